' Runs a step-by-step wizard that clips the chosen map layers by each polygon of a user-picked
' polygon layer and writes the results as shapefiles, personal or file geodatabases, DXF files or
' clipped images. The form load lists the map's visible layers by name. The move buttons fill the
' output list, and a double-click on that list stores a per-layer where clause in
' m_pLayerQueryDefs. Button1 selects every feature of the clip layer, and choosing a naming field
' in ComboBox2 turns that selection into two parallel collections of projected polygons and their
' names. Leaving wizard step 1 calls GetSelectedLayer, which sorts the chosen names into feature
' and raster layer collections; Finish then calls pickupData. pickupData hands one polygon, a
' union of all polygons, or each polygon in turn to PickupByOneClipGeometry, which dispatches
' feature layers to the format-specific helpers and clips each raster.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ADODB
Imports GISServices
Imports System.IO

Public Class frmCustomMapNoClip
    ''假定数据是按标准图幅结合表来裁切的
    ''MapNo是来自裁切面数据集的MapNo字段，Geometry为裁切面的范围，只有一个裁切面。
    ''pMap是数据所在的地图
    Dim m_bShapeUnion As Boolean     '标识是否把入选范围图片合并为一个范围
    ''' <summary>
    ''' Copied from TextBox1 after the output location is chosen; the extraction itself reads
    ''' TextBox1.Text directly when it builds output paths.
    ''' </summary>
    Public m_strPath As String
    ''' <summary>
    ''' Clip polygons, already projected into m_pSpatialReference, in 1-based VB Collection order;
    ''' ComboBox2_SelectedIndexChanged adds to this and m_ClipMapNoCollection together, so item i
    ''' here belongs to name i there.
    ''' </summary>
    Dim m_ClipgeometryCollection As New Collection
    ''' <summary>
    ''' Names read from the chosen field of each clip feature; each one becomes part of an output
    ''' file, folder or image name.
    ''' </summary>
    Dim m_ClipMapNoCollection As New Collection
    ''' <summary>
    ''' Set by the two-argument constructor; the Load handler reads LayerCount and SpatialReference
    ''' from it, so the form has to be built with that constructor.
    ''' </summary>
    Public m_pMap As IMap
    ''' <summary>
    ''' Filled by GetSelectedLayer with raster layers whose names are in ListBox2, in the order they
    ''' appear there.
    ''' </summary>
    Dim m_pRasterLayerCollection As New Collection
    ''' <summary>
    ''' Filled by GetSelectedLayer with feature layers from ListBox2; PickupByOneClipGeometry clips
    ''' them in this order.
    ''' </summary>
    Dim m_pFeatureLayerCollection As New Collection
    ''' <summary>
    ''' Taken from the map in the constructor; clip polygons are projected into it, it drives the
    ''' default cell size and it is passed to every helper as the output coordinate system.
    ''' </summary>
    Dim m_pSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
    ''' <summary>
    ''' Set by GetSelectedLayer; the wizard uses them to skip the output or image steps, and
    ''' PickupByOneClipGeometry uses them to choose which passes to run.
    ''' </summary>
    Dim m_bHasRaster, m_bHasFeatureLayer As Boolean
    Dim NoDataValue As Double
    ''' <summary>
    ''' Read by GetSelectedLayer to choose the default image format in ComboBox1.
    ''' </summary>
    Dim m_pPixelType As Integer
    ''' <summary>
    ''' Cursor over m_pSel opened by the naming-field handler; Button1 clears it before a new clip
    ''' layer is loaded.
    ''' </summary>
    Dim m_pFeatureCursor As IFeatureCursor   '要素游标
    ''' <summary>
    ''' Count of features selected in the clip layer, shown in Label5; zero stops Button1 before any
    ''' field is listed.
    ''' </summary>
    Dim m_lCount As Long            '记录集数
    ''' <summary>
    ''' List of clsFeatureClassQueryDef objects keyed by layer name; a layer without an entry is
    ''' clipped with an empty where clause.
    ''' </summary>
    Dim m_pLayerQueryDefs As New Collection
    ''' <summary>
    ''' Template object handed to clsPickupDXF only in the direct DXF export branch.
    ''' </summary>
    Dim m_pDXFTemplete As New clsDXFTemplete
    ''' <summary>
    ''' Selection of every feature in the clip layer, built by Button1 and searched again each time
    ''' a naming field is chosen.
    ''' </summary>
    Dim m_pSel As ISelectionSet
    ''' <summary>
    ''' Converter configured through frmConvertSetting in optCut_Click and used to turn the scratch
    ''' workspace into the output file when bolExpDXF is False.
    ''' </summary>
    Dim mpCDistConvert As CDistConvert
    ''' <summary>
    ''' Set from optOut at the start of pickupData; selects between the converter branch and the
    ''' direct DXF branch.
    ''' </summary>
    Dim bolExpDXF As Boolean = False '是否导出DXF
    ''' <summary>
    ''' Template path, scale and code returned by FrmStrikeCondition in optOut_Click and passed on
    ''' to the direct DXF export.
    ''' </summary>
    Dim sDXFpath As String    '模板文件路径
    Dim sScale As String
    Dim sCode As String
    ''' <summary>
    ''' Gate on the Next button in Button5_Click: choosing DXF output sets it False, and only a
    ''' confirmed optOut or optCut dialog sets it True again.
    ''' </summary>
    Dim bolStrikeDXF As Boolean = True '是否打散DXF
    '
    '******************************************************************************
    '函数名称：cmdOneIn1_Click
    '功能说明：将选中的一个或多个图层从可选图层列表移到输出图层列表
    '参数说明：
    '           sender：
    '             e   ：事件
    '返回值：无
    '******************************************************************************

    Private Sub cmdOneIn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOneIn1.Click
        ' Always moves the first selected index because each RemoveAt shifts later items, and
        ' their selection, down one place; with items 1 and 3 selected, item 1 moves first and the
        ' old item 3, now at index 2, moves next.
        While ListBox1.SelectedIndices.Count > 0
            ListBox2.Items.Add(ListBox1.Items(ListBox1.SelectedIndices(0)))
            ListBox1.Items.RemoveAt(ListBox1.SelectedIndices(0))
        End While

        ' Nothing is left selected after the move, which is why the single-move button is disabled
        ' just below.
        ListBox1.ClearSelected()
        If ListBox1.Items.Count <> 0 Then
            cmdAllIn1.Enabled = True
        Else
            cmdAllIn1.Enabled = False
        End If
        cmdOneIn1.Enabled = False
        ' Every move handler keeps the rule that Next is enabled exactly when the output list has
        ' at least one layer.
        If ListBox2.Items.Count <> 0 Then
            cmdAllOut1.Enabled = True
            WizardControl1.NextButtonEnabled = True
        Else
            cmdAllOut1.Enabled = False
            WizardControl1.NextButtonEnabled = False
        End If

    End Sub

    Private Sub cmdAllIn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllIn1.Click
        Dim lCount As Integer
        Dim i As Integer

        ' Appends the names after any already in the output list, in source order, before the
        ' source list is emptied.
        For i = 0 To ListBox1.Items.Count - 1
            ListBox2.Items.Add(ListBox1.Items(i))
        Next      '将列表中所有图层全部放入输出图层列表

        ListBox1.Items.Clear()
        cmdOneIn1.Enabled = False
        cmdAllIn1.Enabled = False

        If ListBox2.Items.Count <> 0 Then
            cmdAllOut1.Enabled = True
            WizardControl1.NextButtonEnabled = True
        Else
            cmdAllOut1.Enabled = False
            WizardControl1.NextButtonEnabled = False
        End If

    End Sub
    '******************************************************************************
    '函数名称：cmdOneOut1_Click
    '功能说明：将选中的一个或多个图层从输出图层列表移到可选图层列表
    '参数说明：
    '           sender：
    '             e   ：事件
    '返回值：无
    '******************************************************************************
    Private Sub cmdOneOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOneOut1.Click
        ' Same index-0 loop as the move-in handler, in the opposite direction.
        While ListBox2.SelectedIndices.Count > 0   '支持多选
            ListBox1.Items.Add(ListBox2.Items(ListBox2.SelectedIndices(0)))
            ListBox2.Items.RemoveAt(ListBox2.SelectedIndices(0))
        End While

        ListBox2.ClearSelected()
        If ListBox1.Items.Count <> 0 Then
            cmdAllIn1.Enabled = True
        Else
            cmdAllIn1.Enabled = False
        End If
        cmdOneOut1.Enabled = False

        If ListBox2.Items.Count <> 0 Then
            cmdAllOut1.Enabled = True
            WizardControl1.NextButtonEnabled = True
        Else
            cmdAllOut1.Enabled = False
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    Private Sub cmdAllOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllOut1.Click
        Dim lCount As Integer
        Dim i As Integer

        For i = 0 To ListBox2.Items.Count - 1
            ListBox1.Items.Add(ListBox2.Items(i))
        Next              '将所有数据层放回可选图层列表

        ListBox2.Items.Clear()
        cmdOneOut1.Enabled = False
        cmdAllOut1.Enabled = False
        ' Single-line form of the same check: move-all-in stays usable while layers remain in the
        ' source list.
        If ListBox1.Items.Count > 0 Then cmdAllIn1.Enabled = True Else cmdAllIn1.Enabled = False
        If ListBox2.Items.Count <> 0 Then
            WizardControl1.NextButtonEnabled = True
        Else

            WizardControl1.NextButtonEnabled = False
        End If

    End Sub
   
    ''' <summary>
    ''' The single-move button follows whether anything is selected in the source list after each
    ''' click.
    ''' </summary>
    Private Sub ListBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.Click
        If ListBox1.SelectedIndices.Count > 0 Then
            cmdOneIn1.Enabled = True
        Else
            cmdOneIn1.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' A double-click moves only the focused item, not a whole multi-selection.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        If ListBox1.SelectedIndex < 0 Then Exit Sub
        ListBox2.Items.Add(ListBox1.Items(ListBox1.SelectedIndex))
        ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
        If ListBox1.Items.Count <> 0 Then
            cmdAllIn1.Enabled = True
        Else
            cmdAllIn1.Enabled = False
        End If
        cmdOneIn1.Enabled = False
        If ListBox2.Items.Count <> 0 Then
            cmdAllOut1.Enabled = True
            WizardControl1.NextButtonEnabled = True
        Else
            cmdAllOut1.Enabled = False
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    Private Sub ListBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.Click
        If ListBox2.SelectedIndices.Count > 0 Then
            cmdOneOut1.Enabled = True
        Else
            cmdOneOut1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens a query property sheet for the layer's feature class and stores the where clause the
    ''' user enters, so that later extraction filters the features of that layer.
    ''' </summary>
    Private Sub ListBox2_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.DoubleClick
        Try
            If ListBox2.SelectedIndex < 0 Then Exit Sub
            Dim pFeatureClass As IFeatureClass
            Dim bolExit As Boolean
            Dim pFeatureClassQueryDef As clsFeatureClassQueryDef

            bolExit = False
            ' An existing definition for this name is reused, so pressing OK again overwrites its
            ' where clause; bolExit marks a new object that is added to the list only when OK is
            ' pressed.
            pFeatureClassQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, ListBox2.SelectedItem)
            If pFeatureClassQueryDef Is Nothing Then
                pFeatureClassQueryDef = New clsFeatureClassQueryDef
                pFeatureClassQueryDef.m_LayerName = ListBox2.SelectedItem
                bolExit = True
            End If
            ' A name with no feature class behind it shows an error and exits before any dialog
            ' opens.
            pFeatureClass = GetFeatureClassByLayerName(m_pMap, ListBox2.SelectedItem)
            If pFeatureClass Is Nothing Then
                MsgBox("没有找到该选择条目的要素类。", MsgBoxStyle.Critical, "错误")
                Exit Sub
            End If

            Dim pSheet As ESRI.ArcGIS.Framework.IComPropertySheet
            Dim pSet As ISet
            Dim pQueryPropertyPage As ESRI.ArcGIS.GeoDatabaseUI.IQueryPropertyPage
            Dim pPage As ESRI.ArcGIS.Framework.IComPropertyPage

            pSheet = New ESRI.ArcGIS.Framework.ComPropertySheetClass
            pSet = New SetClass
            pSheet.Title = "定义查询条件"
            pSheet.HideHelpButton = True
            pSheet.HideApplyButton = True
            ' The set holds the object the sheet edits; the property page reads its fields from
            ' pQueryPropertyPage.Table.
            pSet.Add(pFeatureClass)
            pSheet.AddCategoryID(New UIDClass)
            pQueryPropertyPage = New ESRI.ArcGIS.GeoDatabaseUI.QueryPropertyPageClass
            pQueryPropertyPage.Table = pFeatureClass
            pPage = pQueryPropertyPage
            pPage.Title = "定义过滤条件"
            pSheet.AddPage(pPage)
            ' EditProperties returns True only when the user confirms, so a cancelled dialog
            ' changes no stored clause.
            If pSheet.EditProperties(pSet, 0) Then
                pFeatureClassQueryDef.m_WhereClause = pQueryPropertyPage.QueryFilter.WhereClause
                If bolExit = True Then
                    m_pLayerQueryDefs.Add(pFeatureClassQueryDef)
                End If
            End If

        Catch ex As Exception
            MsgBox("定义查询条件时出现错误没有找到该选择条目的要素类。" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
    End Sub

    '******************************************************************************
    '函数名称：frmStandardMapNoClip_Load
    '功能说明：激活程序，初始化数据
    '参数说明：无
    '返回值：无
    '******************************************************************************
    Private Sub frmStandardMapNoClip_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Long
        Dim pLayer As ESRI.ArcGIS.Carto.ILayer
        ' Only names are listed, so every later lookup matches by name and a duplicate name
        ' resolves to the first map layer that carries it.
        For i = 0 To m_pMap.LayerCount - 1
            pLayer = m_pMap.Layer(i)
            If pLayer.Visible = True And Not TypeOf pLayer Is IGdbRasterCatalogLayer Then
                ListBox1.Items.Add(pLayer.Name)   '将地图中的可见图层添加到可选列表上
            End If
        Next
        ' Shows the map's coordinate system, which the constructor also uses as the output
        ' reference.
        Label4.Text = m_pMap.SpatialReference.Name
        Me.WizardControl1.NextButtonEnabled = False
    End Sub

    '******************************************************************************
    '函数名称：Button5_Click
    '功能说明：选择输出文件所在目录
    '参数说明：
    '           sender：
    '             e   ：事件
    '返回值：无
    '********************************************************************************
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        ' With union checked and several clip polygons, pickupData uses TextBox1 as the complete
        ' output path, so a file name is requested; with one polygon it appends the map number and
        ' an extension, so a folder is requested. SHP output is always a folder.
        If chbFeatureUnion.Checked = True Then
            If optSHP.Checked = True Then  '标识输出目标为SHP文件
                FolderBrowserDialog1.Description = "请选择要保存的SHP所在的目录。"
                If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                    TextBox1.Text = FolderBrowserDialog1.SelectedPath
                End If
            ElseIf optMDB.Checked = True Then   '标识输出目标为个人数据库
                If m_ClipgeometryCollection.Count = 1 Then
                    FolderBrowserDialog1.Description = "请选择要保存的个人空间数据库所在的目录。"
                    If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        TextBox1.Text = FolderBrowserDialog1.SelectedPath
                    End If
                Else
                    SaveFileDialog1.Title = "请选择要保存的个人空间数据库（MDB）名"
                    SaveFileDialog1.Filter = "个人空间数据库（MDB）文件(*.mdb)|*.mdb"
                    If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        TextBox1.Text = SaveFileDialog1.FileName
                    End If
                End If

            ElseIf optFileGDB.Checked = True Then   '标识输出目标为文件数据库
                If m_ClipgeometryCollection.Count = 1 Then
                    FolderBrowserDialog1.Description = "请选择要保存的个人空间数据库所在的目录。"
                    If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        TextBox1.Text = FolderBrowserDialog1.SelectedPath
                    End If
                Else
                    SaveFileDialog1.Title = "请选择要保存的文件型个人空间数据库名"
                    SaveFileDialog1.Filter = "文件型个人空间数据库文件(*.gdb)|*.gdb"
                    If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        TextBox1.Text = SaveFileDialog1.FileName
                    End If
                End If
            ElseIf optFileDXF.Checked = True Then    '标识输出目标为DXF文件
                If m_ClipgeometryCollection.Count = 1 Then
                    FolderBrowserDialog1.Description = "请选择要保存的DXF所在的目录。"
                    If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        TextBox1.Text = FolderBrowserDialog1.SelectedPath
                    End If
                Else
                    SaveFileDialog1.Title = "请选择要保存的DXF文件名"
                    SaveFileDialog1.Filter = "DXF文件(*.dxf)|*.dxf"
                    If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        TextBox1.Text = SaveFileDialog1.FileName
                    End If
                End If
            End If
        Else                          ''标识输出数据目标为目录（用户要求可以任意格式的数据）
            FolderBrowserDialog1.Description = "请选择要保存的SHP所在的目录。"
            If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                TextBox1.Text = FolderBrowserDialog1.SelectedPath
            End If
        End If
        m_strPath = TextBox1.Text
        If Trim(TextBox1.Text) = "" Then
            WizardControl1.NextButtonEnabled = False
        Else
            ' While DXF output waits for an export or conversion option to be confirmed, a chosen
            ' path alone does not enable Next.
            If bolStrikeDXF = True Then
                WizardControl1.NextButtonEnabled = True
            End If
        End If


    End Sub

    '******************************************************************************
    '函数名称：Button1_Click
    '功能说明：按键，选择参考多边形图层
    '参数说明：无
    '返回值：无
    '******************************************************************************
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i As Long
        Dim j As Long
        ' Dropping the old cursor means a stale search over a previous clip layer cannot be read
        ' again.
        m_pFeatureCursor = Nothing
        Dim pDataLoader As DIST.DDP.DataLoader.IDataLoader
        pDataLoader = New DIST.DDP.DataLoader.DataLoader
        ' ShowFrame returns False when the loader dialog is cancelled, and the current clip
        ' settings stay as they were.
        If pDataLoader.ShowFrame() = False Then Exit Sub
        ComboBox2.Text = ""
        ComboBox2.Items.Clear()
        pDataLoader.Reset()
        Dim pLayer As ESRI.ArcGIS.Carto.ILayer = pDataLoader.Next
        If pLayer Is Nothing Then
            Exit Sub
        End If
        ' First pass only counts the loaded layers; more than one is rejected because one clip
        ' layer feeds the polygon collections.
        Dim itemNumber As Integer = 0
        While Not pLayer Is Nothing
            itemNumber = itemNumber + 1
            pLayer = pDataLoader.Next
        End While
        If itemNumber > 1 Then
            MessageBox.Show("本操作只支持单层选择", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Reset rewinds the loader so that the single layer can be read again.
        pDataLoader.Reset()
        pLayer = pDataLoader.Next
        Try
            ' The implicit cast throws for a layer that is not a feature layer, and the Catch
            ' below reports it.
            Dim pFL As IFeatureLayer = pLayer
            Dim pfcMD As IFeatureClass = pFL.FeatureClass
            ' Clip features must be simple polygons because each shape is later used as an
            ' IPolygon clip boundary.
            If pfcMD.FeatureType <> esriFeatureType.esriFTSimple Or pfcMD.ShapeType <> esriGeometryType.esriGeometryPolygon Then
                MessageBox.Show("请选择Polygon要素类！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Dim pDS As IDataset = pfcMD
            TextBox2.Text = pDS.Name

            Dim pFS As IFeatureSelection = pFL
            ' A Nothing filter selects every feature, and the New result replaces any earlier
            ' selection on the layer.
            pFS.SelectFeatures(Nothing, esriSelectionResultEnum.esriSelectionResultNew, False)
            m_pSel = pFS.SelectionSet
            m_lCount = m_pSel.Count

            If m_lCount = 0 Then
                '等于0时
                MsgBox("图层中没有要素。 '" & pFL.Name & "' ")
                Exit Sub
            End If

            Label5.Text = "共有 " & m_lCount.ToString & " 个图幅。"

            ' Only the geometry list is emptied here; both parallel lists are rebuilt together
            ' once a field is picked in ComboBox2.
            m_ClipgeometryCollection.Clear()
            j = pfcMD.Fields.FieldCount
            Dim pfd As ESRI.ArcGIS.Geodatabase.IField = Nothing
            ' Every field of the clip layer is offered, and the chosen one supplies the
            ' per-polygon names.
            For i = 0 To j - 1
                ComboBox2.Items.Add(pfcMD.Fields.Field(i).Name)
            Next
        Catch ex As Exception
            MessageBox.Show(String.Format("获取参考面层失败：{0}", ex.Message), "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    '******************************************************************************
    '函数名称：WizardControl1_BackButtonClick
    '功能说明：按键时
    '参数说明：
    '           sender：
    '           args：
    '返回值：无
    '******************************************************************************
    Private Sub WizardControl1_BackButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardClickEventArgs) Handles WizardControl1.BackButtonClick
        ' Going back from step 5 with no raster layers lowers the step index one extra place, so
        ' the step passed over on the way forward is passed over again.
        Try
            WizardControl1.NextButtonEnabled = True
            Select Case sender.CurrentStepIndex
                Case 5
                    If m_bHasRaster = False Then
                        sender.CurrentStepIndex = sender.CurrentStepIndex - 1
                        WizardControl1.NextButtonEnabled = True
                    End If

            End Select
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    '******************************************************************************
    '函数名称：WizardControl1_CancelButtonClick
    '功能说明：取消，确认后关闭窗口
    '参数说明：
    '           sender：
    '             e   ：
    '返回值：无
    '******************************************************************************
    Private Sub WizardControl1_CancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WizardControl1.CancelButtonClick
        ' Only a confirmed Yes closes the form; No leaves the wizard where it was.
        If MsgBox("你真的要退出数据提取系统吗？", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "确认退出") = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub

    '******************************************************************************
    '函数名称：WizardControl1_FinishButtonClick
    '功能说明：完成
    '参数说明：
    '           sender：
    '             e   ：
    '返回值：无
    '******************************************************************************
    Private Sub WizardControl1_FinishButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WizardControl1.FinishButtonClick
        ' The whole extraction runs on the UI thread; the Refresh calls inside are what keep the
        ' labels and progress bars current while it works.
        pickupData()
    End Sub

    ''' <summary>
    ''' Rebuilds both layer collections and the two flags from the names now in ListBox2 and, when
    ''' rasters are present, sets the default resolution and image format; it returns True on every
    ''' path that finishes.
    ''' </summary>
    Private Function GetSelectedLayer() As Boolean
        Dim i, j As Integer
        Dim pLayer As ILayer
        Dim nIndex As Integer
        Dim dXCellSize, dYCellSize As Double
        Dim pf As ESRI.ArcGIS.DataSourcesRaster.IRasterBand
        Dim pfc As ESRI.ArcGIS.DataSourcesRaster.IRasterBandCollection
        Dim pRS As ESRI.ArcGIS.Carto.IRasterLayer
        Dim pRaster As ESRI.ArcGIS.DataSourcesRaster.IRasterProps
        Dim pEnv As IEnvelope
        ' The loop bound is fixed when the loop starts, so removing item 1 that many times empties
        ' the collection.
        For i = 1 To m_pRasterLayerCollection.Count
            m_pRasterLayerCollection.Remove(1)
        Next
        For i = 1 To m_pFeatureLayerCollection.Count
            m_pFeatureLayerCollection.Remove(1)
        Next
        nIndex = 0
        m_bHasRaster = False
        m_bHasFeatureLayer = False
        For i = 0 To ListBox2.Items.Count - 1
            For j = 0 To m_pMap.LayerCount - 1
                pLayer = m_pMap.Layer(j)
                ' Exit For keeps only the first map layer with a matching name.
                If pLayer.Name = ListBox2.Items.Item(i) Then
                    If TypeOf (pLayer) Is IFeatureLayer Then
                        m_bHasFeatureLayer = True
                        m_pFeatureLayerCollection.Add(pLayer)
                    ElseIf TypeOf (pLayer) Is IRasterLayer Then
                        m_bHasRaster = True
                        nIndex = nIndex + 1
                        m_pRasterLayerCollection.Add(pLayer)
                    End If
                    Exit For
                End If
            Next
        Next
        ' Only the first raster layer sets the defaults. Cell size is extent over pixel count, so
        ' a 1000-unit-wide, 500-pixel raster gives 2, and 800 units over 400 rows gives 2; the
        ' average, 2, is shown as "2.0".
        If m_bHasRaster = True Then
            pLayer = m_pRasterLayerCollection.Item(1)
            pRS = pLayer
            pfc = pRS.Raster
            pf = pfc.Item(0)
            pRaster = pf
            pRaster = GetDefaultRasterProps(pRS)
            '如果图层坐标系和选择的输出坐标系相同,CellSize不能取图层坐标系下的大小
            If Utilities.IsEqual(pRaster.SpatialReference, Me.m_pSpatialReference) Then   '判断两个坐标系是否相同
                dXCellSize = (pRaster.Extent.XMax - pRaster.Extent.XMin) / pRaster.Width
                dYCellSize = (pRaster.Extent.YMax - pRaster.Extent.YMin) / pRaster.Height
            Else
                ' When the raster's reference differs, the raster properties are given the output
                ' reference so that the extent, and the cell size derived from it, is measured in
                ' output units.
                pRaster = pRS.Raster
                pRaster.SpatialReference = m_pSpatialReference
                dXCellSize = (pRaster.Extent.XMax - pRaster.Extent.XMin) / pRaster.Width
                dYCellSize = (pRaster.Extent.YMax - pRaster.Extent.YMin) / pRaster.Height
            End If
            txtXStep.Text = Format((dXCellSize + dYCellSize) / 2, "#######0.0#########")
            ' Index 1 is GRID and index 0 is TIFF, as mapped in PickupByOneClipGeometry; 1-bit,
            ' unsigned char and short pixels default to TIFF and every other type to GRID.
            ComboBox1.SelectedIndex = 1
            Select Case m_pPixelType   '像素值类型判断图像类型
                Case rstPixelType.PT_U1
                    ComboBox1.SelectedIndex = 0
                Case rstPixelType.PT_UCHAR
                    ComboBox1.SelectedIndex = 0
                Case rstPixelType.PT_SHORT
                    ComboBox1.SelectedIndex = 0
                Case rstPixelType.PT_LONG
                    ComboBox1.SelectedIndex = 1
                Case rstPixelType.PT_FLOAT
                    ComboBox1.SelectedIndex = 1
                Case rstPixelType.PT_DOUBLE
                    ComboBox1.SelectedIndex = 1
                Case Else
                    ComboBox1.SelectedIndex = 1
            End Select
        End If
        Return True
    End Function

    '******************************************************************************
    '函数名称：WizardControl1_NextButtonClick
    '功能说明：按键时
    '参数说明：
    '           sender：
    '           args：
    '返回值：无
    '******************************************************************************
    Private Sub WizardControl1_NextButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardNextButtonClickEventArgs) Handles WizardControl1.NextButtonClick
        ' Case 1 runs GetSelectedLayer as the user leaves layer selection. Case 2 skips the vector
        ' output step when no feature layer is chosen, and case 3 skips the image step when there
        ' are feature layers but no rasters; each then enables Next only if the path needed for
        ' the following step is filled in.
        Try
            WizardControl1.NextButtonText = "下一步"
            Select Case sender.CurrentStepIndex
                Case 0
                    If ListBox2.Items.Count = 0 Then
                        WizardControl1.NextButtonEnabled = False
                    Else
                        WizardControl1.NextButtonEnabled = True
                    End If
                Case 1
                    GetSelectedLayer()
                Case 2
                    If Not m_bHasFeatureLayer Then
                        sender.CurrentStepIndex = sender.CurrentStepIndex + 1
                        If Trim(txtImageFileName.Text) = "" Then
                            WizardControl1.NextButtonEnabled = False
                        Else

                            WizardControl1.NextButtonEnabled = True
                        End If
                    Else

                        If Trim(TextBox1.Text) = "" Then
                            WizardControl1.NextButtonEnabled = False
                        Else

                            WizardControl1.NextButtonEnabled = True
                        End If
                    End If
                Case 3

                    If m_bHasFeatureLayer And Not m_bHasRaster Then
                        sender.CurrentStepIndex = sender.CurrentStepIndex + 1
                    Else
                        If Trim(txtImageFileName.Text) = "" Then
                            WizardControl1.NextButtonEnabled = False
                        Else
                            WizardControl1.NextButtonEnabled = True
                        End If
                    End If
                Case 4
                Case 5
            End Select

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Chooses one of three paths: a single clip polygon, all polygons unioned into one, or each
    ''' polygon separately. Each path calls PickupByOneClipGeometry; afterwards the timing is
    ''' reported, the report list can be saved as a text log, and the form closes with OK.
    ''' </summary>
    Private Sub pickupData()
        Dim t1, t2 As Date
        Dim t
        t1 = Now()
        Dim pClipPolygon As ESRI.ArcGIS.Geometry.IPolygon
        Dim datasetPath As String
        Dim strMapNoPath As String
        Dim i As Long
        Dim bOK As Boolean
        Try
            If optOut.Checked = True Then '导出DXF
                bolExpDXF = True
            Else
                bolExpDXF = False
            End If
            ' The update project name goes into a shared global only when update mode is selected.
            If OptionUpdate.Checked = True Then  '用于更新数据
                g_FeatureUpdateProjectName = Trim(tbUpdateProjectName.Text)
            End If
            strMapNoPath = ""
            datasetPath = ""

            bOK = True
            pClipPolygon = Nothing

            ' With exactly one polygon its map number names the output, whether or not union is
            ' checked.
            If m_ClipgeometryCollection.Count = 1 Then   '仅有一个裁切范围对象
                lbMainMessage.Text = "总的进度：    正在进行图号为：" & m_ClipMapNoCollection(1) & " 处理工作..."
                lbMainMessage.Refresh()

                pClipPolygon = m_ClipgeometryCollection(1)
                ProgressBar1.Value = 0
                ProgressBar1.Step = 1
                ProgressBar1.Minimum = 0
                ' PickupByOneClipGeometry resets this range when feature layers are present, so
                ' this range governs the bar only in raster-only runs.
                ProgressBar1.Maximum = (m_pFeatureLayerCollection.Count + m_pRasterLayerCollection.Count) * 2
                lbMainMessage.Refresh()

                '将数据输出到相应位置
                If optSHP.Checked = True Then                '输出目标是SHP文件，一个范围对象一个目录
                    ' For example, with TextBox1 holding D:\out and map number A1, shapefiles go
                    ' to D:\out\A1 and MDB output to D:\out\A1.mdb.
                    strMapNoPath = TextBox1.Text & "\" & m_ClipMapNoCollection(1)

                ElseIf optMDB.Checked = True Then            '输出目标是个人数据库，一个范围对象一个mdb文件
                    strMapNoPath = TextBox1.Text & "\" & m_ClipMapNoCollection(1) & ".mdb"

                ElseIf optFileGDB.Checked = True Then         '输出目标是文件数据库，一个范围对象一个gdb文件
                    strMapNoPath = TextBox1.Text & "\" & m_ClipMapNoCollection(1) & ".gdb"

                ElseIf optFileDXF.Checked = True Then         '输出目标是DXF文件
                    strMapNoPath = TextBox1.Text & "\" & m_ClipMapNoCollection(1) & ".dxf"

                End If
                PickupByOneClipGeometry(pClipPolygon, strMapNoPath, m_ClipMapNoCollection(1))

            Else          '有多个裁切范围对象
                Dim sMapNoCollection As String
                sMapNoCollection = ""


                '初始化进度条
                ProgressBar1.Value = 0
                ProgressBar1.Step = 1
                ProgressBar1.Minimum = 0
                ProgressBar1.Maximum = (m_pFeatureLayerCollection.Count + m_pRasterLayerCollection.Count) * 2
                lbMainMessage.Text = "总的进度：    正在进行图号的合并。"
                lbMainMessage.Refresh()

                ' Union mode merges every polygon into one boundary with
                ' ITopologicalOperator.Union, joins the names with "、" for the report, and runs a
                ' single extraction.
                If chbFeatureUnion.Checked = True Then
                    Dim polygon As ESRI.ArcGIS.Geometry.IPolygon
                    Dim topoOper As ESRI.ArcGIS.Geometry.ITopologicalOperator

                    pClipPolygon = Nothing
                    For i = 1 To m_ClipgeometryCollection.Count
                        polygon = m_ClipgeometryCollection.Item(i)
                        If sMapNoCollection = "" Then
                            sMapNoCollection = m_ClipMapNoCollection(i)
                        Else
                            sMapNoCollection = sMapNoCollection & "、" & m_ClipMapNoCollection(i)
                        End If
                        ' The first polygon starts the union; each later one is merged into the
                        ' running result.
                        If Not pClipPolygon Is Nothing Then   '对多边形取并集
                            topoOper = pClipPolygon
                            pClipPolygon = topoOper.Union(polygon)
                        Else
                            pClipPolygon = polygon
                        End If
                    Next
                    lstReport.Items.Add("***********************开始进行图号为 " & sMapNoCollection & " 数据合并...")
                    lbMainMessage.Text = "总的进度：    正在进行数据的提取..."
                    lbMainMessage.Refresh()

                    '将数据输出到相应位置
                    datasetPath = Trim(TextBox1.Text)

                    ' TextBox1 is used unchanged as the output path, and the empty name means
                    ' raster outputs get no name suffix.
                    PickupByOneClipGeometry(pClipPolygon, datasetPath, "")  '将数据取出到相应的位置

                Else  '不合并数据
                    ' Separate mode: twice the layer count times the polygon count, for example (2
                    ' feature + 1 raster) × 4 polygons × 2 = 24.
                    ProgressBar1.Value = 0
                    ProgressBar1.Step = 1
                    ProgressBar1.Minimum = 0
                    ProgressBar1.Maximum = m_pFeatureLayerCollection.Count * m_ClipgeometryCollection.Count + m_pRasterLayerCollection.Count * m_ClipgeometryCollection.Count
                    ProgressBar1.Maximum = ProgressBar1.Maximum * 2
                    Dim sMapNo As String
                    ' Each polygon gets its own output path built from its name, which is also
                    ' passed on as the raster file suffix.
                    For i = 1 To m_ClipgeometryCollection.Count
                        sMapNo = m_ClipMapNoCollection(i)
                        lstReport.Items.Add("***********************开始进行图号为 " & sMapNo & " 数据提取...")
                        lbMainMessage.Text = "总的进度：    正在进行图号为 " & sMapNo & " 数据提取..."
                        lbMainMessage.Refresh()
                        pClipPolygon = m_ClipgeometryCollection(i)
                        '将数据输出到相应位置
                        If optSHP.Checked = True Then
                            datasetPath = TextBox1.Text & "\" & sMapNo
                        ElseIf optMDB.Checked = True Then
                            datasetPath = TextBox1.Text & "\" & sMapNo & ".mdb"
                        ElseIf optFileGDB.Checked = True Then
                            datasetPath = TextBox1.Text & "\" & sMapNo & ".gdb"
                        ElseIf optFileDXF.Checked = True Then
                            datasetPath = TextBox1.Text & "\" & sMapNo & ".dxf"
                        End If
                        PickupByOneClipGeometry(pClipPolygon, datasetPath, sMapNo)  '将数据取出到相应的位置
                    Next
                End If
            End If
            t2 = Now()
            ' Elapsed time in whole seconds between the start and end timestamps.
            t = DateDiff(DateInterval.Second, t1, t2)
            MsgBox("数据转换完成。共花费时间：" & t & " 秒。    请按确定保存转换日志", MsgBoxStyle.Information, "信息")
            ' Saving the log has its own Try, so a write failure is reported but the form still
            ' closes with OK afterwards.
            Try
                SaveFileDialog1.Title = "请输入要输出的日志文件名"
                SaveFileDialog1.Filter = "文本文件(*.txt)|*.txt"
                SaveFileDialog1.FileName = ""

                If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' Passing False to OpenTextFileWriter overwrites an existing file instead of
                    ' appending, and every report line is written in list order.
                    Dim sw As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)
                    Dim icount As Long
                    For icount = 0 To lstReport.Items.Count - 1
                        sw.WriteLine(lstReport.Items.Item(icount))
                    Next
                    sw.Close()
                End If
            Catch ex As Exception
                MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
            End Try
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
    End Sub
    '******************************************************************************
    '函数名称：PickupByOneClipGeometry
    '功能说明：将每个图幅图层裁切并分别输出到一个目录
    '参数说明：
    '           pClipPolygon：裁切范围（完全套合图幅图层的一个图幅多边形），
    '           sDatasetPathName：文件存放的路径，
    '           ss：图幅号或编号
    '返回值：Boolean
    '******************************************************************************

    Private Function PickupByOneClipGeometry(ByVal pClipPolygon As ESRI.ArcGIS.Geometry.IPolygon, ByVal sDatasetPathName As String, ByVal ss As String) As Boolean
        Dim bResult As Boolean
        Dim recordCount As Long
        Dim lTotalCount As Long
        Dim lFileSize As Long
        Dim lImageSize As Long
        Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pFeatureLayer As IFeatureLayer
        Dim nodeName As String = ""
        Dim pCmdSHP As clsPickupSHP
        Dim i As Integer
        Dim pos As Long
        Dim pDS As IDataset
        Dim strLayerMessage As String
        Dim pFeatureClassQueryDef As clsFeatureClassQueryDef
        Dim queryExpression As String
        Dim dirnfo As DirectoryInfo
        Dim file As FileInfo
        Dim files() As FileInfo
        Dim bOK As Boolean
        Try
            ' The envelope is used only to write the extent into the status text.
            pEnv = pClipPolygon.Envelope

            If m_bHasFeatureLayer = True Then

                '初始化进度条
                ProgressBar1.Step = 1
                ProgressBar1.Minimum = 0
                ProgressBar1.Value = 0
                ' The extra steps leave room for the raster pass, which advances the same bar.
                If m_bHasRaster = True Then
                    ProgressBar1.Maximum = m_pFeatureLayerCollection.Count + m_pRasterLayerCollection.Count
                Else
                    ProgressBar1.Maximum = m_pFeatureLayerCollection.Count
                End If

                ' SHP: each layer is clipped by a new clsPickupSHP; a failed layer skips the
                ' file-size tally and the loop moves to the next one.
                If optSHP.Checked = True Then '判断是输出目标类型：SHP


                    For i = 1 To m_pFeatureLayerCollection.Count       '从左到右依次裁切所有数据层
                        pFeatureLayer = m_pFeatureLayerCollection(i)     '获取数据要素类
                        ProgressBar1.Value = ProgressBar1.Value + 1      '进度条加1
                        lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()
                        pFeatureClassQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)    ''获取图层的查询定义
                        If pFeatureClassQueryDef Is Nothing Then
                            queryExpression = ""
                        Else
                            queryExpression = pFeatureClassQueryDef.m_WhereClause
                        End If

                        pDS = pFeatureLayer                                  '获取数据集设置
                        nodeName = pDS.BrowseName
                        ' Keeps the text after the first dot, so "owner.ROADS" becomes "ROADS";
                        ' without a dot InStr returns 0, and Mid from position 1 keeps the whole
                        ' name.
                        pos = InStr(1, nodeName, ".")
                        nodeName = Mid(nodeName, pos + 1)                    '获取裁切shp文件名称
                        pCmdSHP = New clsPickupSHP
                        bOK = pCmdSHP.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, nodeName, pClipPolygon, queryExpression, m_pSpatialReference, OptionUpdate.Checked, lstReport, lbLayerMessage, ProgressBar2, recordCount)
                        If bOK = False Then
                            Continue For
                        End If
                        ' Adds up the files in the output folder whose base name equals the layer
                        ' name, i.e. the parts of that shapefile; the / 1000 gives a Double that
                        ' is rounded back into the Long as kB.
                        dirnfo = New DirectoryInfo(sDatasetPathName)
                        files = dirnfo.GetFiles()
                        For Each file In files
                            If IO.Path.GetFileNameWithoutExtension(file.Name) = nodeName Then
                                lFileSize = lFileSize + file.Length
                            End If
                        Next
                        lFileSize = lFileSize / 1000
                        strLayerMessage = "按自定义图幅结合表裁切到Shp成功。" _
                         & "图层名：" & nodeName _
                         & "范围: XMin =" + Format(pEnv.XMin, "########.####") + ",YMin =" + Format(pEnv.YMin, "########.####") _
                         + ",XMax =" + Format(pEnv.XMax, "########.####") + ",YMax = " + Format(pEnv.YMax, "########.####")

                    Next
                ElseIf optMDB.Checked = True Then                   '判断是输出目标类型：MDB
                    ' MDB: one clsPickupMDB writes every layer into the same .mdb, and recordCount
                    ' from each call accumulates into lTotalCount.
                    lTotalCount = 0
                    Dim pCmdMDB As clsPickupMDB

                    pCmdMDB = New clsPickupMDB

                    For i = 1 To m_pFeatureLayerCollection.Count       '从左到右依次裁切所有数据层
                        pFeatureLayer = m_pFeatureLayerCollection(i)
                        ProgressBar1.Value = ProgressBar1.Value + 1
                        lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()
                        pFeatureClassQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                        If pFeatureClassQueryDef Is Nothing Then
                            queryExpression = ""
                        Else
                            queryExpression = pFeatureClassQueryDef.m_WhereClause
                        End If
                        pDS = pFeatureLayer
                        nodeName = pDS.BrowseName
                        pos = InStr(1, nodeName, ".")
                        nodeName = Mid(nodeName, pos + 1)


                        bOK = pCmdMDB.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, nodeName, pClipPolygon, queryExpression, m_pSpatialReference, OptionUpdate.Checked, lstReport, lbLayerMessage, ProgressBar2, recordCount)
                        If bOK = False Then
                            bResult = False
                        End If
                        lTotalCount = lTotalCount + recordCount
                        pFeatureLayer = Nothing
                    Next
                    pCmdMDB = Nothing
                    ' Size of the finished .mdb file in kB.
                    Dim file2 As System.IO.FileInfo = New System.IO.FileInfo(sDatasetPathName)
                    lFileSize = file2.Length
                    lFileSize = lFileSize / 1000
                    ' After the For loop, i is one past the last index, so three layers give i = 4
                    ' and a reported count of 3.
                    strLayerMessage = "按自定义图幅结合表裁切数据到MDB文件成功。" _
                    & "提取图层数：" & i - 1 _
                    & "。"
                ElseIf optFileGDB.Checked = True Then                   '判断是输出目标类型：FileGDB

                    lTotalCount = 0
                    Dim pCmdFGDB As clsPickupFGDB
                    ' File geodatabase: a new helper is used per layer, and the size is the sum of
                    ' the files directly inside the .gdb folder.
                    For i = 1 To m_pFeatureLayerCollection.Count
                        pFeatureLayer = m_pFeatureLayerCollection(i)
                        ProgressBar1.Value = ProgressBar1.Value + 1
                        lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()
                        pFeatureClassQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                        If pFeatureClassQueryDef Is Nothing Then
                            queryExpression = ""
                        Else
                            queryExpression = pFeatureClassQueryDef.m_WhereClause
                        End If
                        pDS = pFeatureLayer
                        nodeName = pDS.BrowseName
                        pos = InStr(1, nodeName, ".")
                        nodeName = Mid(nodeName, pos + 1)
                        pCmdFGDB = New clsPickupFGDB
                        bOK = pCmdFGDB.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, nodeName, pClipPolygon, queryExpression, m_pSpatialReference, OptionUpdate.Checked, lstReport, lbLayerMessage, _
                                ProgressBar2, recordCount)
                        If bOK = False Then
                            bResult = False
                        End If
                        lTotalCount = lTotalCount + recordCount
                    Next

                    Dim file1 As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(sDatasetPathName)
                    lFileSize = 0
                    For Each file In file1.GetFiles()
                        lFileSize = lFileSize + file.Length
                    Next
                    lFileSize = lFileSize / 1000
                    strLayerMessage = "按自定义图幅结合表裁切数据到MDB文件成功。" _
                           & "提取图层数：" & i - 1 _
                           & "。"
                ElseIf optFileDXF.Checked = True Then
                    ' Converter branch: features are written to a new scratch workspace, and
                    ' mpCDistConvert then converts that workspace to the output file, so
                    ' optCut_Click must already have configured the converter.
                    If bolExpDXF = False Then    ''不导出DXF文件
                        Dim pWSFactory As ESRI.ArcGIS.Geodatabase.IScratchWorkspaceFactory
                        Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace
                        Dim TmpGDBpath As String
                        pWSFactory = New ESRI.ArcGIS.DataSourcesGDB.ScratchWorkspaceFactory
                        pWorkspace = pWSFactory.CreateNewScratchWorkspace
                        TmpGDBpath = pWorkspace.PathName
                        ' One extra step is reserved for the conversion, and the bar is filled to
                        ' its maximum once the conversion returns.
                        ProgressBar1.Maximum = ProgressBar1.Maximum + 1
                        Dim pPickupDXF As clsPickupDXF
                        pPickupDXF = New clsPickupDXF
                        pPickupDXF.m_pLayerQueryDefs = m_pLayerQueryDefs
                        pPickupDXF.m_pMap = m_pMap
                        pPickupDXF.m_pPolygon = pClipPolygon
                        pPickupDXF.Write2DXFEx(m_pFeatureLayerCollection, pClipPolygon, m_pSpatialReference, TmpGDBpath, lstReport, lbLayerMessage, lbMainMessage, ProgressBar1, ProgressBar2)

                        '执行DXF文件输出
                        mpCDistConvert.StrMDB = TmpGDBpath
                        mpCDistConvert.StrFile = sDatasetPathName
                        bOK = mpCDistConvert.ConvertMdb2Dwg(lbMainMessage, ProgressBar2)
                        ProgressBar1.Value = ProgressBar1.Maximum
                        If bOK = False Then
                            bResult = False
                        End If
                        pWSFactory = Nothing
                        pWorkspace = Nothing
                    Else   '直接导出DXF文件
                        Dim pWSFactoryDXF As ESRI.ArcGIS.Geodatabase.IScratchWorkspaceFactory
                        Dim pWorkspaceDXF As ESRI.ArcGIS.Geodatabase.IWorkspace
                        Dim pWorkspacePoly As ESRI.ArcGIS.Geodatabase.IWorkspace
                        Dim TmpDXFpath As String
                        pWSFactoryDXF = New ESRI.ArcGIS.DataSourcesGDB.ScratchWorkspaceFactory
                        pWorkspaceDXF = pWSFactoryDXF.CreateNewScratchWorkspace
                        pWorkspacePoly = pWSFactoryDXF.CreateNewScratchWorkspace
                        TmpDXFpath = pWorkspaceDXF.PathName
                        Dim pPickupDXF As clsPickupDXF
                        pPickupDXF = New clsPickupDXF
                        pPickupDXF.m_pLayerQueryDefs = m_pLayerQueryDefs
                        pPickupDXF.m_pMap = m_pMap
                        pPickupDXF.m_pPolygon = pClipPolygon
                        pPickupDXF.m_pDXFTemplete = m_pDXFTemplete
                        pPickupDXF.sScale = sScale
                        pPickupDXF.sCodeName = sCode
                        ProgressBar1.Maximum = ProgressBar1.Maximum + 1
                        pPickupDXF.Write2DXF(m_pFeatureLayerCollection, pClipPolygon, m_pSpatialReference, TmpDXFpath, lstReport, lbLayerMessage, lbMainMessage, ProgressBar1, ProgressBar2, pWorkspacePoly)

                        '执行DXF文件输出

                        '实施打散PloyLine和pPoint
                        bOK = Utilities.writeDXF(pWorkspacePoly, sDXFpath, sDatasetPathName, lbMainMessage, ProgressBar1, lbLayerMessage, ProgressBar2)
                        If bOK = False Then
                            bResult = False
                        End If
                    End If
                End If
            End If
            ' Rasters are clipped after any vector pass, whether or not feature layers were
            ' chosen.
            Dim pRasterLayer As ESRI.ArcGIS.Carto.IRasterLayer
            For i = 1 To m_pRasterLayerCollection.Count     '裁所有栅格图层
                pRasterLayer = m_pRasterLayerCollection(i)
                ' The step can exceed Maximum when the range was sized for feature layers only;
                ' the empty Catch swallows that error so the raster is still clipped.
                Try
                    ProgressBar1.Value = ProgressBar1.Value + 1      '进度条加1
                Catch ex As Exception : End Try
                lbMainMessage.Text = "开始进行栅格图层数据的提取..."    '刷新状态
                ProgressBar1.Refresh()
                lbMainMessage.Refresh()
                Dim sImageFormat As String
                Dim pRasterDS As IRasterDataset
                sImageFormat = ""
                ' The name is the layer name without its extension, then the text after the first
                ' dot, then _ss; a layer "dem.tif" with ss "A1" gives "dem_A1", saved as
                ' dem_A1.tif in the image folder for TIFF.
                nodeName = System.IO.Path.GetFileNameWithoutExtension(pRasterLayer.Name)  '获取栅格文件中文件名称
                pos = InStr(1, nodeName, ".")                               '查找文件名到“.”之前的位置
                nodeName = Mid(nodeName, pos + 1)
                If ss <> "" Then                                  '将大地图里的获取的名称后加个[_ss]ss为范围里所选图块的名称
                    nodeName = nodeName & "_" & ss
                End If
                ' Index 0 is TIFF, 1 is GRID with no extension, 2 is IMAGINE .img; any other index
                ' leaves the format empty.
                Select Case Me.ComboBox1.SelectedIndex            '获取输出的图像类型
                    Case 0                                        'tiff
                        sImageFormat = "TIFF"
                        nodeName = txtImageFileName.Text & "\" & nodeName & ".tif"
                    Case 1                                        'grid
                        nodeName = txtImageFileName.Text & "\" & nodeName

                        sImageFormat = "GRID"
                    Case 2                                        'imagin
                        nodeName = txtImageFileName.Text & "\" & nodeName & ".img"
                        sImageFormat = "IMAGINE Image"
                End Select

                ' CDbl throws on non-numeric resolution text, and the outer Catch then ends this
                ' polygon and logs the error.
                pRasterDS = ClipRaster(pRasterLayer, pClipPolygon, nodeName, sImageFormat, CDbl(Me.txtXStep.Text), m_pSpatialReference, lstReport)            '执行栅格裁切
                ' A Nothing dataset from ClipRaster counts as a failed raster for this boundary.
                If Not pRasterDS Is Nothing Then
                    If sImageFormat = "TIFF" Or sImageFormat = "IMAGINE Image" Then
                        file = New System.IO.FileInfo(nodeName)
                        lImageSize = file.Length
                    ElseIf sImageFormat = "GRID" Then
                        dirnfo = New DirectoryInfo(txtImageFileName.Text)
                        files = dirnfo.GetFiles()
                        For Each file In files
                            If IO.Path.GetFileNameWithoutExtension(file.Name) = nodeName Then
                                lImageSize = lImageSize + file.Length
                            End If
                        Next
                    End If
                
                    lImageSize = lImageSize / 1000
                    strLayerMessage = "按自定义图幅结合表裁切数据到" _
                        & sImageFormat _
                        & "图像成功。" _
                        & "范围: XMin =" + Format(pEnv.XMin, "########.####") + ",YMin =" + Format(pEnv.YMin, "########.####") _
                        + ",XMax =" + Format(pEnv.XMax, "########.####") + ",YMax = " + Format(pEnv.YMax, "########.####")

                Else
                    bResult = False
                End If
            Next
        Catch ex As Exception
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Leaves m_pMap and the output reference unset, which the Load handler relies on.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub
    ''' <summary>
    ''' The output coordinate system is taken from the map itself.
    ''' </summary>
    Public Sub New(ByVal pmap As IMap, ByVal pGCS As ESRI.ArcGIS.Geometry.ISpatialReference)
        MyBase.New()

        InitializeComponent()
        m_pMap = pmap
        m_pSpatialReference = m_pMap.SpatialReference
    End Sub

    ''' <summary>
    ''' Folder for clipped images; Next follows whether a folder has been chosen.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        FolderBrowserDialog1.Description = "请选择要保存的图像的目录名。"
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.txtImageFileName.Text = FolderBrowserDialog1.SelectedPath
        End If

        If Trim(txtImageFileName.Text) = "" Then
            Me.WizardControl1.NextButtonEnabled = False
        Else
            Me.WizardControl1.NextButtonEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Handles both mode radios, so the project-name box and its label are enabled only while
    ''' update mode is selected.
    ''' </summary>
    Private Sub OptionOutput_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionUpdate.CheckedChanged, OptionOutput.CheckedChanged
        Label11.Enabled = Not OptionOutput.Checked
        tbUpdateProjectName.Enabled = Not OptionOutput.Checked
    End Sub

    ''' <summary>
    ''' Shapefile output forces plain output mode and disables update mode and the DXF group.
    ''' </summary>
    Private Sub optSHP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSHP.Click
        OptionOutput.Checked = True
        OptionUpdate.Enabled = False
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        bolStrikeDXF = True
    End Sub

    ''' <summary>
    ''' MDB output leaves the current output or update choice as it is and allows update mode.
    ''' </summary>
    Private Sub optMDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMDB.Click
        OptionUpdate.Enabled = True
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        bolStrikeDXF = True
    End Sub

    Private Sub optFileGDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileGDB.Click
        OptionOutput.Checked = True
        OptionUpdate.Enabled = True
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        bolStrikeDXF = True
    End Sub

    ''' <summary>
    ''' DXF output disables Next and clears bolStrikeDXF until an export option dialog is confirmed
    ''' in optOut_Click or optCut_Click.
    ''' </summary>
    Private Sub optFileDXF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileDXF.Click
        OptionOutput.Checked = True
        OptionUpdate.Enabled = False
        GBoxDXF.Enabled = True
        WizardControl1.NextButtonEnabled = False
        bolStrikeDXF = False
    End Sub

    ''' <summary>
    ''' Rebuilds both polygon and name collections from every selected clip feature each time a
    ''' field is chosen; a missing field or an empty value exits partway through with Next still
    ''' disabled.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        WizardControl1.NextButtonEnabled = False
        If ComboBox2.Text = "" Then
            Exit Sub
        End If
        m_ClipgeometryCollection.Clear()
        m_ClipMapNoCollection.Clear()
        Dim pGeometry As ESRI.ArcGIS.Geometry.IPolygon = Nothing
        Dim pFeature As IFeature
        Dim iFldNo As Long
        ' Searches the whole selection with no filter; recycling is off, so each NextFeature
        ' returns a separate feature object.
        m_pSel.Refresh()
        m_pSel.Search(Nothing, False, m_pFeatureCursor)
        pFeature = m_pFeatureCursor.NextFeature
        Dim strErroeMapNo As String
        While Not pFeature Is Nothing
            iFldNo = pFeature.Fields.FindField(ComboBox2.Text)
            If iFldNo < 0 Then
                Exit Sub
            End If
            ' An empty name stops the rebuild because every value becomes part of a file or folder
            ' name.
            strErroeMapNo = Utilities.ConvertDBNullToStr(pFeature.Value(iFldNo))
            If strErroeMapNo = "" Then
                System.Windows.Forms.MessageBox.Show("""" & ComboBox2.Text & """" & " 字段存在空值或不能获取有效字符，不能作为保存文件的名称！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            pGeometry = pFeature.Shape
            ' A feature without a shape is reported and skipped, so the collections can hold fewer
            ' items than m_lCount.
            If pGeometry Is Nothing Then
                lstReport.Items.Add("          不能得到 " & pFeature.Fields.Field(iFldNo).Name & " 为 " & strErroeMapNo & " 的多边形数据，该范围数据不能被提取。")
                lstReport.Items.Add("")
                lstReport.Items.Add("")
            Else
                ' The polygon is projected in place into the output reference before it is stored,
                ' so every clip runs in output coordinates.
                pGeometry.Project(m_pSpatialReference)
                m_ClipgeometryCollection.Add(pGeometry)
                m_ClipMapNoCollection.Add(strErroeMapNo)
            End If

            pFeature = m_pFeatureCursor.NextFeature
        End While

        WizardControl1.NextButtonEnabled = True
    End Sub



    ''' <summary>
    ''' Opens the export option dialog; cancelling unchecks the option and blocks Next, confirming
    ''' stores the template path, scale and code and enables Next once an output path exists.
    ''' </summary>
    Private Sub optOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOut.Click
        Dim frmC As New FrmStrikeCondition
        frmC.ShowDialog()
        If frmC.diaglogResult = False Then
            optOut.Checked = False
            bolStrikeDXF = False
            WizardControl1.NextButtonEnabled = False
        Else
            sDXFpath = frmC.sDXFPath
            sScale = frmC.sScale
            sCode = frmC.sCode
            bolStrikeDXF = True
            If TextBox1.Text <> "" Then
                WizardControl1.NextButtonEnabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates a new converter, lets frmConvertSetting configure it, and enables Next only if the
    ''' result passes bCheckValid and an output path exists; any exception is swallowed with Next
    ''' left disabled.
    ''' </summary>
    Private Sub optCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCut.Click
        Try
            WizardControl1.NextButtonEnabled = False
            Dim frmSetting As New frmConvertSetting

            mpCDistConvert = New CDistConvert
            frmSetting.InitForm(mpCDistConvert)

            frmSetting.ShowDialog(Me)

            If frmSetting.DialogResult = Windows.Forms.DialogResult.Cancel Then          '按窗口上的取消按钮
                optCut.Checked = False
                bolStrikeDXF = False
                WizardControl1.NextButtonEnabled = False
                Exit Sub
            End If

            ' The converter returned by the settings form replaces the one passed in.
            mpCDistConvert = frmSetting.DistConvertObject

            If bCheckValid() = False Then
                optCut.Checked = False
                bolStrikeDXF = False
                WizardControl1.NextButtonEnabled = False
                Exit Sub
            End If
            
            bolStrikeDXF = True
            If Not String.IsNullOrEmpty(TextBox1.Text) Then
                WizardControl1.NextButtonEnabled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns False if the converter is missing, has no drawing template, or lacks a table name,
    ''' extension object or table, showing a message in the last two cases.
    ''' </summary>
    Private Function bCheckValid() As Boolean
        Try
            If mpCDistConvert Is Nothing Then
                Return False
            End If
            If String.IsNullOrEmpty(mpCDistConvert.StrModal) Then
                MsgBox("dwg模板文件未设置!", MsgBoxStyle.Information, "提示")
                Return False
            End If
            If String.IsNullOrEmpty(mpCDistConvert.m_strTable) Or mpCDistConvert.m_ipExtend Is Nothing Or mpCDistConvert.m_ipTable Is Nothing Then
                MsgBox("扩展属性MDB未设置或设置不正确!", MsgBoxStyle.Information, "提示")
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


End Class
