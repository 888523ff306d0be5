' Drives a wizard that extracts the layers of a map, clipped to the outlines of map sheets given
' by map number, into shapefiles, personal or file geodatabases, DXF files and raster images. Load
' lists the map's layers, the user moves some of them into ListBox2 and enters map numbers in
' lstMapNO, and Next at step 1 runs GetSelectedLayer, which sorts the chosen layers into the
' feature and raster collections. Finish calls pickupData, which turns each map number into a
' polygon and passes one polygon or a union of them to PickupByOneClipGeometry. Optional where
' clauses collected per layer in m_pLayerQueryDefs are applied during that clipping.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.GeoAnalyst
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.SpatialAnalyst
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.esriSystem
Imports DIST.DDP.DataLoader
Imports System.IO
Imports GISServices
Imports ADODB
Imports System.Runtime.InteropServices

Public Class frmStandardMapNoClip
#Region "全局变量"
    Private m_bShapeUnion As Boolean

    ''' <summary>
    ''' Clip polygons built by pickupData, one per map number that resolves to a sheet outline. VB
    ''' Collection, so it is 1-based, and it is kept index-aligned with m_ClipMapNoCollection.
    ''' Button5 also reads its count to decide between a folder dialog and a file dialog.
    ''' </summary>
    Private m_ClipgeometryCollection As New Collection
    ''' <summary>
    ''' Map numbers in the same order as m_ClipgeometryCollection. They name the per-sheet output
    ''' files, the raster suffixes and the report lines.
    ''' </summary>
    Private m_ClipMapNoCollection As New Collection

    ''' <summary>
    ''' Source map for the layer list and for name lookups. It is set only by the New(pmap)
    ''' constructor, and Load dereferences it.
    ''' </summary>
    Public m_pMap As IMap       '地图
    Private m_pGCS As ESRI.ArcGIS.Geometry.ISpatialReference  '大地坐标系统

    ''' <summary>
    ''' Raster layers chosen in ListBox2, filled by GetSelectedLayer. The first one decides the
    ''' default cell size and output format.
    ''' </summary>
    Private m_pRasterLayerCollection As New Collection
    ''' <summary>
    ''' Feature layers chosen in ListBox2, filled by GetSelectedLayer in ListBox2 order. Every
    ''' output branch of PickupByOneClipGeometry loops over it.
    ''' </summary>
    Private m_pFeatureLayerCollection As New Collection

    ''' <summary>
    ''' Output coordinate system, copied from the map in New(pmap). It is handed to the
    ''' sheet-polygon builders, to every clip call and to the cell-size calculation.
    ''' </summary>
    Private m_pSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
    Private m_bHasRaster As Boolean '标识输出数据是否包含栅格数据
    Private m_bHasFeatureLayer As Boolean '标识输出数据是否包含地物要素
    Private NoDataValue As Double
    ''' <summary>
    ''' Read by GetSelectedLayer to choose the default raster format in ComboBox1. Integer types up
    ''' to 16 bits give index 0; every other value gives index 1.
    ''' </summary>
    Private m_pPixelType As Integer

    ''' <summary>
    ''' clsFeatureClassQueryDef entries keyed by layer name, created in ListBox2_DoubleClick.
    ''' PickupByOneClipGeometry looks them up per layer, and the DXF writers receive the whole
    ''' collection.
    ''' </summary>
    Private m_pLayerQueryDefs As New Collection

    ''' <summary>
    ''' Template object given to clsPickupDXF only in the exploded DXF branch (bolExpDXF True).
    ''' </summary>
    Private m_pDXFTemplete As New clsDXFTemplete
    '添加地理转换的组件
    Private mpCDistConvert As CDistConvert   'dxf的地理转换对象
    ''' <summary>
    ''' Set from optOut.Checked at the start of pickupData. True selects Write2DXF with the template
    ''' fields below; False selects Write2DXFEx followed by mpCDistConvert.ConvertMdb2Dwg.
    ''' </summary>
    Private bolExpDXF As Boolean = False '输出Dxf时是打散还是不 true表示打散,false表示不打散
    ''' <summary>
    ''' Filled, together with sScale and sCode, by optOut_Click from the values confirmed in
    ''' FrmStrikeCondition.
    ''' </summary>
    Private sDXFpath As String '输出dxf的模版文件
    Private sScale As String '输出dxf的比例 
    Private sCode As String '标准图号
    ''' <summary>
    ''' Button5 enables Next only while this is True, so choosing a path cannot advance the wizard
    ''' until the chosen DXF mode has been configured. optFileDXF_Click clears it; a confirmed
    ''' optOut or optCut dialog sets it again.
    ''' </summary>
    Private bolStrikeDXF As Boolean = True '是否裁切dxf，当ture时表示裁切 ，和optSHP选中时下一步button为true或者false
#End Region

    ''' <summary>
    ''' Moves every selected layer name to ListBox2. It always takes SelectedIndices(0) because each
    ''' RemoveAt reindexes the remaining selection, and the loop stops once nothing is selected.
    ''' Next is enabled only while ListBox2 holds at least one layer.
    ''' </summary>
    Private Sub cmdOneIn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOneIn1.Click
        While ListBox1.SelectedIndices.Count > 0
            ListBox2.Items.Add(ListBox1.Items.Item(ListBox1.SelectedIndices(0)))
            ListBox1.Items.RemoveAt(ListBox1.SelectedIndices(0))
        End While
        ListBox1.ClearSelected()
        If ListBox1.Items.Count <> 0 Then
            Me.cmdAllIn1.Enabled = True
        Else
            Me.cmdAllIn1.Enabled = False
        End If
        Me.cmdOneIn1.Enabled = False
        If ListBox2.Items.Count <> 0 Then
            Me.cmdAllOut1.Enabled = True
            Me.WizardControl1.NextButtonEnabled = True
        Else
            Me.cmdAllOut1.Enabled = False
            Me.WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Copies all names in their current order and then clears the source. With an empty ListBox1
    ''' and an empty ListBox2, Next stays disabled.
    ''' </summary>
    Private Sub cmdAllIn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllIn1.Click
        Dim i As Integer
        For i = 0 To ListBox1.Items.Count - 1
            ListBox2.Items.Add(ListBox1.Items.Item(i))
        Next
        ListBox1.Items.Clear()
        Me.cmdOneIn1.Enabled = False
        Me.cmdAllIn1.Enabled = False

        If ListBox2.Items.Count <> 0 Then
            Me.cmdAllOut1.Enabled = True
            Me.WizardControl1.NextButtonEnabled = True
        Else
            Me.cmdAllOut1.Enabled = False
            Me.WizardControl1.NextButtonEnabled = False
        End If

    End Sub

    ''' <summary>
    ''' Mirror of cmdOneIn1_Click: moves selected names back to ListBox1 one SelectedIndices(0) at a
    ''' time. Next is turned off when ListBox2 becomes empty.
    ''' </summary>
    Private Sub cmdOneOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOneOut1.Click
        While ListBox2.SelectedIndices.Count > 0
            ListBox1.Items.Add(ListBox2.Items.Item(ListBox2.SelectedIndices(0)))
            ListBox2.Items.RemoveAt(ListBox2.SelectedIndices(0))
        End While
        ListBox2.ClearSelected()
        If ListBox1.Items.Count <> 0 Then
            Me.cmdAllIn1.Enabled = True
        Else
            Me.cmdAllIn1.Enabled = False
        End If
        Me.cmdOneOut1.Enabled = False
        If ListBox2.Items.Count <> 0 Then
            Me.cmdAllOut1.Enabled = True
            Me.WizardControl1.NextButtonEnabled = True
        Else
            Me.cmdAllOut1.Enabled = False
            Me.WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns every chosen layer to ListBox1. Both outgoing buttons are disabled because ListBox2
    ''' is now empty.
    ''' </summary>
    Private Sub cmdAllOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllOut1.Click
        Dim i As Integer
        For i = 0 To ListBox2.Items.Count - 1
            ListBox1.Items.Add(ListBox2.Items.Item(i))
        Next
        ListBox2.Items.Clear()
        Me.cmdOneOut1.Enabled = False
        Me.cmdAllOut1.Enabled = False
        If ListBox1.Items.Count > 0 Then
            Me.cmdAllIn1.Enabled = True
        Else
            Me.cmdAllIn1.Enabled = False
        End If

        If ListBox2.Items.Count <> 0 Then
            Me.WizardControl1.NextButtonEnabled = True
        Else
            Me.WizardControl1.NextButtonEnabled = False
        End If

    End Sub

    ''' <summary>
    ''' Enables the single-move button on every click. cmdOneIn1_Click copes with an empty selection
    ''' because its loop does not run then.
    ''' </summary>
    Private Sub ListBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.Click
        If Me.ListBox1.SelectedIndices.Count > 0 Then
            Me.cmdOneIn1.Enabled = True
        Else
            Me.cmdOneIn1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Moves the double-clicked item. SelectedIndex is -1 when nothing is selected, which ends the
    ''' handler before any list change.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        If Me.ListBox1.SelectedIndex < 0 Then Exit Sub
        If Me.ListBox1.SelectedIndex < 0 Then Exit Sub
        ListBox2.Items.Add(ListBox1.Items.Item(ListBox1.SelectedIndex))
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

    ''' <summary>
    ''' Enables the single-remove button on every click. cmdOneOut1_Click does nothing harmful with
    ''' an empty selection because its loop does not run.
    ''' </summary>
    Private Sub ListBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox2.Click
        If Me.ListBox2.SelectedIndices.Count > 0 Then
            Me.cmdOneOut1.Enabled = True
        Else
            Me.cmdOneOut1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Lets the user attach a where clause to the double-clicked layer through a query property
    ''' page on its feature class. An existing clsFeatureClassQueryDef is reused, so editing again
    ''' overwrites the clause. A new one is added to m_pLayerQueryDefs only when the sheet is
    ''' confirmed, so cancelling leaves no entry behind.
    ''' </summary>
    Private Sub ListBox2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox2.DoubleClick
        Try
            If ListBox2.SelectedIndex < 0 Then Exit Sub
            Dim bAdd As Boolean = False

            Dim pLayerQueryDef As clsFeatureClassQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, ListBox2.SelectedItem)
            If pLayerQueryDef Is Nothing Then
                pLayerQueryDef = New clsFeatureClassQueryDef
                pLayerQueryDef.m_LayerName = ListBox2.SelectedItem
                bAdd = True
            End If
            ' The feature class is found by the display name held in ListBox2, so this name must
            ' match the layer's name in m_pMap.
            Dim pFeatureClass As IFeatureClass = GetFeatureClassByLayerName(m_pMap, ListBox2.SelectedItem)
            If pFeatureClass Is Nothing Then
                MsgBox("没有找到该选择条目的要素类。", MsgBoxStyle.Critical, "错误")
                Exit Sub
            End If

            ' A property sheet hosting only the query page. The set passed to EditProperties holds
            ' just the one feature class being filtered.
            Dim pCompPropSht As IComPropertySheet, _
                pPageFilter As IComPropertyPage, _
                pFeatureClassSet As ISet

            pCompPropSht = New ComPropertySheet
            pFeatureClassSet = New SetClass
            pCompPropSht.Title = "定义查询条件"
            pCompPropSht.HideHelpButton = True
            pCompPropSht.HideApplyButton = True
            pFeatureClassSet.Add(pFeatureClass)
            pCompPropSht.AddCategoryID(New UIDClass())

            Dim pQueryPP As IQueryPropertyPage = New QueryPropertyPage()
            pQueryPP.Table = pFeatureClass
            pPageFilter = pQueryPP
            pPageFilter.Title = "定义过滤条件"
            pCompPropSht.AddPage(pPageFilter)

            ' EditProperties returns True when the user confirms. Only then is the page's current
            ' where clause stored.
            If pCompPropSht.EditProperties(pFeatureClassSet, 0) = True Then
                pLayerQueryDef.m_WhereClause = pQueryPP.QueryFilter.WhereClause
                If bAdd Then
                    m_pLayerQueryDefs.Add(pLayerQueryDef)
                End If
            End If
        Catch ex As Exception
            MsgBox("定义查询条件时出现错误没有找到该选择条目的要素类。" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
    End Sub

    ''' <summary>
    ''' Lists only visible layers and leaves out raster catalog layers. The listed names are the
    ''' keys that GetSelectedLayer later matches against m_pMap, and Label4 shows the map's
    ''' coordinate system name.
    ''' </summary>
    Private Sub frmStandardMapNoClip_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Long
        Dim pLayer As ILayer
        Me.ListBox1.Items.Clear()
        For i = 0 To m_pMap.LayerCount - 1
            pLayer = m_pMap.Layer(i)
            If pLayer.Visible = True And Not (TypeOf pLayer Is IGdbRasterCatalogLayer) Then
                Me.ListBox1.Items.Add(pLayer.Name)
            End If
        Next i
        Me.Label4.Text = m_pMap.SpatialReference.Name
    End Sub

    ''' <summary>
    ''' Chooses the vector output location. With merging on, shapefiles always go to a folder, while
    ''' MDB, file GDB and DXF use a folder when there is exactly one clip geometry and a single file
    ''' name otherwise. With merging off, a folder is always asked for, because pickupData then
    ''' builds one file per map number inside it.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If Me.chbFeatureUnion.Checked = True Then

            If Me.optSHP.Checked = True Then

                Me.FolderBrowserDialog1.Description = "请选择要保存的SHP所在的目录。"
                If Me.FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then

                    Me.TextBox1.Text = Me.FolderBrowserDialog1.SelectedPath
                End If

            ElseIf Me.optMDB.Checked = True Then

                If Me.m_ClipgeometryCollection.Count = 1 Then
                    Me.FolderBrowserDialog1.Description = "请选择要保存的个人空间数据库所在的目录。"
                    If Me.FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Me.TextBox1.Text = Me.FolderBrowserDialog1.SelectedPath
                    End If
                Else
                    Me.SaveFileDialog1.Title = "请选择要保存的个人空间数据库（MDB）名"
                    Me.SaveFileDialog1.Filter = "个人空间数据库（MDB）文件(*.mdb)|*.mdb"
                    If Me.SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Me.TextBox1.Text = Me.SaveFileDialog1.FileName
                    End If
                End If

            ElseIf Me.optFileGDB.Checked = True Then

                If Me.m_ClipgeometryCollection.Count = 1 Then
                    Me.FolderBrowserDialog1.Description = "请选择要保存的个人空间数据库所在的目录。"
                    If Me.FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Me.TextBox1.Text = Me.FolderBrowserDialog1.SelectedPath
                    End If
                Else
                    Me.SaveFileDialog1.Title = "请选择要保存的文件型个人空间数据库名"
                    Me.SaveFileDialog1.Filter = "文件型个人空间数据库文件(*.gdb)|*.gdb"
                    If Me.SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Me.TextBox1.Text = Me.SaveFileDialog1.FileName
                    End If
                End If
            ElseIf Me.optFileDXF.Checked Then
                If m_ClipgeometryCollection.Count = 1 Then
                    FolderBrowserDialog1.Description = "请选择要保存的DXF所在的目录。"
                    If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
                        TextBox1.Text = FolderBrowserDialog1.SelectedPath
                    End If
                Else
                    Me.SaveFileDialog1.Title = "请选择要保存的DXF文件名"
                    Me.SaveFileDialog1.Filter = "DXF文件(*.dxf)|*.dxf"
                    If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                        TextBox1.Text = SaveFileDialog1.FileName
                    End If
                End If

            End If
        Else
            Me.FolderBrowserDialog1.Description = "请选择要保存的SHP所在的目录。"
            If Me.FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.TextBox1.Text = Me.FolderBrowserDialog1.SelectedPath
            End If
        End If

        ' A blank path disables Next. A non-blank path enables it only when bolStrikeDXF is True;
        ' otherwise Next keeps whatever state it had.
        If Trim(Me.TextBox1.Text) = "" Then
            Me.WizardControl1.NextButtonEnabled = False
        Else
            If bolStrikeDXF Then
                Me.WizardControl1.NextButtonEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Adds one map number typed by the user. Cancelling the InputBox returns an empty string and
    ''' ends the handler.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim pstrTemp As String
        Dim bHas As Boolean
        Dim i As Integer
        Dim aa As String
        Dim DxtNumConvertTool As clsDXTNumConvert '内存图号转换的工具

        aa = InputBox("请输入标准图号名称：", "输入图号")

        If aa = "" Then Exit Sub

        pstrTemp = aa

        '判断是否为旧图号，是旧图号就转为新图号，否则不变
        If Not Utilities.IsMapNumNoMessage(pstrTemp) Then
            '转换
            DxtNumConvertTool = New clsDXTNumConvert()
            ' When IsMapNumNoMessage rejects the input, a conversion is attempted. An empty result
            ' means the converter could not handle the number, and the typed text is kept.
            pstrTemp = DxtNumConvertTool.GetNewDXTNumber(aa)
            '转换不成功的情况处理
            If pstrTemp = "" Then
                pstrTemp = aa '不能转换的图号（如大比例尺图号）按输入的列出
            End If

        End If

        bHas = False
        ' Duplicate check is case-insensitive and ignores surrounding spaces, so "abc" is refused
        ' when " ABC " is already listed. Items are stored trimmed.
        For i = 0 To Me.lstMapNO.Items.Count - 1
            If UCase(Me.lstMapNO.Items.item(i)) = UCase(Trim(pstrTemp)) Then
                bHas = True
                Exit For
            End If
        Next i
        If bHas = False Then
            Me.lstMapNO.Items.Add(Trim(pstrTemp))
        Else
            MsgBox("你输入的图幅名已经在列表中！", MsgBoxStyle.Information, "错误！")
            Exit Sub
        End If
        If Me.lstMapNO.Items.Count > 0 Then
            Me.WizardControl1.NextButtonEnabled = True
        Else
            Me.WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Removes all selected map numbers. It walks SelectedItems from the end because each Remove
    ''' shrinks that collection. Any exception is swallowed and the list stays as far as it got.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            If Me.lstMapNO.SelectedItems.Count < 1 Then Exit Sub
            Dim i As Integer
            For i = Me.lstMapNO.SelectedItems.Count - 1 To 0 Step -1
                Me.lstMapNO.Items.Remove(Me.lstMapNO.SelectedItems.Item(i))
            Next i
            If Me.lstMapNO.Items.Count > 0 Then
                Me.WizardControl1.NextButtonEnabled = True
            Else
                Me.WizardControl1.NextButtonEnabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Empties the map number list and blocks Next, since extraction needs at least one sheet.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Me.lstMapNO.Items.Clear()
        Me.WizardControl1.NextButtonEnabled = False
    End Sub

    ''' <summary>
    ''' Imports map numbers from a text file, one per line, in the format Button10 writes. Each line
    ''' is trimmed and skipped if it is already in the list ignoring case, which also drops repeats
    ''' inside the file. Unlike Button1 no conversion is attempted. Next is re-evaluated even when
    ''' the read fails.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            If Me.OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim pstrTemp As String
                Dim bHas As Boolean
                Dim j As Long
                Dim truckFile As StreamReader = My.Computer.FileSystem.OpenTextFileReader(Me.OpenFileDialog1.FileName)
                Do While truckFile.EndOfStream = False
                    pstrTemp = truckFile.ReadLine
                    bHas = False
                    For j = 0 To Me.lstMapNO.Items.Count - 1
                        If UCase(Me.lstMapNO.Items.Item(j)) = UCase(Trim(pstrTemp)) Then
                            bHas = True
                            Exit For
                        End If
                    Next j
                    If bHas = False Then
                        Me.lstMapNO.Items.Add(Trim(pstrTemp))
                    End If
                Loop
                truckFile.Close()
            End If
        Catch ex As Exception
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
        If Me.lstMapNO.Items.Count > 0 Then
            Me.WizardControl1.NextButtonEnabled = True
        Else
            Me.WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Try

            Me.SaveFileDialog1.Title = "请输入要输出的文本文件名"
            Me.SaveFileDialog1.Filter = "文本文件(*.txt)|*.txt"
            If Me.SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Opening with append False overwrites an existing file. The one-number-per-line
                ' output can be read back by Button3.
                Dim truckFile As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Me.SaveFileDialog1.FileName, False)
                Dim j As Long
                For j = 0 To Me.lstMapNO.Items.Count - 1
                    truckFile.WriteLine(Me.lstMapNO.Items.Item(j))
                Next j
                truckFile.Close()
            End If
        Catch ex As Exception
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
    End Sub

    ''' <summary>
    ''' Moving back always re-enables Next. At step index 5 with no raster chosen, the index is
    ''' lowered once more, the counterpart of the step that NextButtonClick skips when no raster
    ''' layer was chosen.
    ''' </summary>
    Private Sub WizardControl1_BackButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardClickEventArgs) Handles WizardControl1.BackButtonClick
        Try
            WizardControl1.NextButtonEnabled = True
            Select Case sender.CurrentStepIndex
                Case 5
                    '完成设置
                    If m_bHasRaster = False Then
                        sender.CurrentStepIndex = sender.CurrentStepIndex - 1
                        WizardControl1.NextButtonEnabled = True
                    End If
            End Select
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub WizardControl1_CancelButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WizardControl1.CancelButtonClick
        If MsgBox("你真的要退出数据提取系统吗？", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "确认退出") = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub

    Private Sub WizardControl1_FinishButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WizardControl1.FinishButtonClick
        ' All extraction runs from here; nothing is written before Finish is pressed.
        Call Me.pickupData()
    End Sub

    ''' <summary>
    ''' Rebuilds the feature and raster collections from ListBox2 and prepares the raster page. It
    ''' always returns True.
    ''' </summary>
    Private Function GetSelectedLayer() As Boolean

        Dim i As Integer, j As Integer
        Dim nRasterLayerCount As Integer
        ' Removing item 1 Count times empties a 1-based Collection, because later items shift down
        ' after each removal.
        For i = 1 To Me.m_pRasterLayerCollection.Count
            Me.m_pRasterLayerCollection.Remove(1)
        Next
        For i = 1 To Me.m_pFeatureLayerCollection.Count
            Me.m_pFeatureLayerCollection.Remove(1)
        Next

        nRasterLayerCount = 0

        m_bHasRaster = False
        m_bHasFeatureLayer = False
        Dim pLayer As ILayer
        ' For each chosen name, only the first map layer with that name is used (Exit For). Layers
        ' that are neither feature nor raster layers, such as group layers, are not collected.
        For j = 0 To Me.ListBox2.Items.Count - 1
            For i = 0 To Me.m_pMap.LayerCount - 1
                pLayer = m_pMap.Layer(i)
                If pLayer.Name = Me.ListBox2.Items.Item(j) Then
                    If TypeOf pLayer Is IFeatureLayer Then
                        Me.m_bHasFeatureLayer = True
                        Me.m_pFeatureLayerCollection.Add(pLayer)
                    ElseIf TypeOf pLayer Is IRasterLayer Then
                        Me.m_bHasRaster = True
                        nRasterLayerCount = nRasterLayerCount + 1
                        Me.m_pRasterLayerCollection.Add(pLayer)
                    End If
                    Exit For
                End If
            Next i
        Next j

        If Me.m_bHasRaster = True Then

            '地面分辨率的确定，取预处理的平均地面分辨率
            Dim pSTemp As Single

            ' Only the first raster layer determines the suggested cell size.
            pLayer = Me.m_pRasterLayerCollection.Item(1)
            Dim pRasterLayer As ESRI.ArcGIS.Carto.IRasterLayer
            pRasterLayer = pLayer
            Dim pRasterBandCollection As IRasterBandCollection
            pRasterBandCollection = pRasterLayer.Raster
            Dim pRasterBand As IRasterBand
            pRasterBand = pRasterBandCollection.Item(0)
            Dim pRasterProps As ESRI.ArcGIS.DataSourcesRaster.IRasterProps
            pRasterProps = pRasterBand
            ' The properties used below come from mdlRasterPickup.GetDefaultRasterProps for this
            ' layer.
            pRasterProps = mdlRasterPickup.GetDefaultRasterProps(pRasterLayer)
            Dim f1, f2 As Single

            ' When the raster's coordinate system differs from the output one, it is assigned to
            ' the raster's own props so that Extent, and therefore the cell size, are expressed in
            ' output units.
            If Not Utilities.IsEqual(pRasterProps.SpatialReference, Me.m_pSpatialReference) Then
                pRasterProps = pRasterLayer.Raster
                pRasterProps.SpatialReference = Me.m_pSpatialReference
                f1 = (pRasterProps.Extent.XMax - pRasterProps.Extent.XMin) / pRasterProps.Width
                f2 = (pRasterProps.Extent.YMax - pRasterProps.Extent.YMin) / pRasterProps.Height
            Else
                f1 = (pRasterProps.Extent.XMax - pRasterProps.Extent.XMin) / pRasterProps.Width
                f2 = (pRasterProps.Extent.YMax - pRasterProps.Extent.YMin) / pRasterProps.Height
            End If

            ' Mean of the x and y cell sizes. Example: an extent 1000 wide over 500 columns gives
            ' 2, and 600 high over 200 rows gives 3, so txtXStep shows 2.5. The format always
            ' keeps at least one decimal.
            pSTemp = (f1 + f2) / 2
            Me.txtXStep.Text = Format(pSTemp, "#######0.0#########")
            '输出图像文件类型确定
            Me.ComboBox1.SelectedIndex = 1
            Select Case Me.m_pPixelType
                Case rstPixelType.PT_U1
                    Me.ComboBox1.SelectedIndex = 0
                Case rstPixelType.PT_UCHAR
                    Me.ComboBox1.SelectedIndex = 0
                Case rstPixelType.PT_SHORT
                    Me.ComboBox1.SelectedIndex = 0
                Case rstPixelType.PT_LONG
                    Me.ComboBox1.SelectedIndex = 1
                Case rstPixelType.PT_FLOAT
                    Me.ComboBox1.SelectedIndex = 1
                Case rstPixelType.PT_DOUBLE
                    Me.ComboBox1.SelectedIndex = 1
                Case Else
                    Me.ComboBox1.SelectedIndex = 1
            End Select
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs with the index of the step being left. Step 0 sets Next from ListBox2 and disables
    ''' merging when exactly one map number is listed. Step 1 builds the layer collections, which
    ''' steps 2 and 3 rely on. Steps 2 and 3 add one to the index to skip the vector or raster
    ''' output page when that kind of layer was not chosen, and set Next from the path the next page
    ''' needs.
    ''' </summary>
    Private Sub WizardControl1_NextButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardNextButtonClickEventArgs) Handles WizardControl1.NextButtonClick
        Try
            WizardControl1.NextButtonText = "下一步"
            Select Case sender.CurrentStepIndex
                Case 0
                    If Me.ListBox2.Items.Count = 0 Then
                        Me.WizardControl1.NextButtonEnabled = False
                    Else
                        Me.WizardControl1.NextButtonEnabled = True
                    End If

                    If lstMapNO.Items.Count = 1 Then chbFeatureUnion.Enabled = False Else chbFeatureUnion.Enabled = True
                Case 1
                    ' Must run before step 2, since m_bHasFeatureLayer and m_bHasRaster are only
                    ' set here.
                    GetSelectedLayer()
                Case 2  '输出设置

                    If Me.m_bHasFeatureLayer = False Then
                        '当没有矢量数据时
                        sender.CurrentStepIndex = sender.CurrentStepIndex + 1
                        If Trim(txtImageFileName.Text) = "" Then
                            WizardControl1.NextButtonEnabled = False
                        Else
                            WizardControl1.NextButtonEnabled = True
                        End If
                    Else
                        If Trim(Me.TextBox1.Text) = "" Then
                            Me.WizardControl1.NextButtonEnabled = False
                        Else
                            Me.WizardControl1.NextButtonEnabled = True
                        End If
                    End If
                Case 3
                    ' Feature layers without rasters skip the raster output page.
                    If m_bHasFeatureLayer = True And m_bHasRaster = False Then
                        sender.CurrentStepIndex = sender.CurrentStepIndex + 1
                    Else
                        If Trim(Me.txtImageFileName.Text) = "" Then
                            Me.WizardControl1.NextButtonEnabled = False
                        Else
                            Me.WizardControl1.NextButtonEnabled = True
                        End If
                    End If

                Case 4   '输出数据文件选择

                Case 5  '完成设置
            End Select
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the extraction. It checks the update project name, resolves every map number to a sheet
    ''' polygon, then makes one, merged, or per-sheet calls to PickupByOneClipGeometry. Afterwards
    ''' it offers to save lstReport as a log and closes the form with DialogResult OK.
    ''' </summary>
    Private Sub pickupData()
        Dim pDateTime1, pDateTime2 As DateTime
        Dim pTimeSpan As Object '获取程序的运行时间

        pDateTime1 = Now
        Dim pPolygon As IPolygon
        Dim Id As Long  '用于指示数据中图幅的数量
        Dim mapSheetName As String = ""
        Dim outputFileName As String
        Dim bRet As Boolean = True
        Dim DBMapnumber As String
        Dim tCurrentMapNumber As String

        Dim objTable As ADODB.Recordset '检查更新工程名
        Dim i As Integer
        Try
            If Me.optOut.Checked = True Then
                ' optOut checked means exploded DXF output with a template; this flag picks the
                ' DXF branch in PickupByOneClipGeometry.
                bolExpDXF = True
            Else
                bolExpDXF = False
            End If
            ' In update mode the project name must not already exist in tbUpdateFeatures. An empty
            ' name only triggers the notice, and the lookup still runs with the empty value.
            If Me.OptionUpdate.Checked = True Then
                g_FeatureUpdateProjectName = Trim(Me.tbUpdateProjectName.Text)
                If g_FeatureUpdateProjectName = "" Then
                    MessageBox.Show("请输入更新工程名称", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                objTable = New ADODB.Recordset
                Dim cmdName As New ADODB.Command
                cmdName.ActiveConnection = gDBConnect
                cmdName.CommandText = "select objectid from tbUpdateFeatures where ProjectName = ?"
                cmdName.Parameters.Append(cmdName.CreateParameter("ProjectName", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, g_FeatureUpdateProjectName))
                ' A static cursor is used so that RecordCount reports the real number of matching
                ' rows.
                objTable.Open(cmdName, , ADODB.CursorTypeEnum.adOpenStatic)

                If objTable Is Nothing Then
                    MsgBox("系统出现错误，错误原因：得不到RS对象。", MsgBoxStyle.Critical, "错误信息")
                    objTable.Close()
                    objTable = Nothing
                    Exit Sub
                End If

                ' Any existing row with this project name stops the whole extraction before
                ' anything is written.
                If objTable.RecordCount >= 1 Then
                    MsgBox("已经存在相同名称的要素工程名称，请输入一个不同的要素工程名称。", MsgBoxStyle.Critical, "错误信息")
                    objTable.Close()
                    objTable = Nothing
                    Exit Sub
                End If
                objTable.Close()
                objTable = Nothing
            End If
            mapSheetName = ""
            outputFileName = ""

            bRet = True
            pPolygon = Nothing

            ' Numbers rejected by IsMapNumNoMessage are resolved as large-scale sheet numbers, and
            ' the rest as standard ones. Both are built in the output coordinate system.
            For i = 0 To Me.lstMapNO.Items.Count - 1
                tCurrentMapNumber = Me.lstMapNO.Items.Item(i)
                DBMapnumber = tCurrentMapNumber

                If Not Utilities.IsMapNumNoMessage(DBMapnumber) Then

                    pPolygon = GISServices.Sheet.LargeScaleMapNO.GetPolygonFromLargeMapNO(DBMapnumber, Me.m_pSpatialReference)
                    If pPolygon Is Nothing Then

                        ' An unresolvable sheet is only logged, followed by two blank lines, and
                        ' skipped. Polygon and number are added together, so both collections stay
                        ' the same length.
                        lstReport.Items.Add("          不能得到图号为 " & tCurrentMapNumber & " 的多边形数据，该图幅数据不能被提取。")
                        lstReport.Items.Add("")
                        lstReport.Items.Add("")
                    Else
                        Me.m_ClipgeometryCollection.Add(pPolygon)
                        Me.m_ClipMapNoCollection.Add(tCurrentMapNumber)
                    End If
                Else

                    pPolygon = GISServices.Sheet.StandardMapNO.GetPolygonFromMapNO(DBMapnumber, Me.m_pSpatialReference)
                    If pPolygon Is Nothing Then

                        lstReport.Items.Add("          不能得到图号为 " & tCurrentMapNumber & " 的多边形数据，该图幅数据不能被提取。")
                        lstReport.Items.Add("")
                        lstReport.Items.Add("")
                    Else
                        Me.m_ClipgeometryCollection.Add(pPolygon)
                        Me.m_ClipMapNoCollection.Add(tCurrentMapNumber)
                    End If
                End If
            Next i

            ' One polygon means a single extraction named after its map number inside the folder
            ' from TextBox1. For folder F and number N, the names are F\N for shapefiles, or
            ' F\N.mdb, F\N.gdb or F\N.dxf.
            If Me.m_ClipgeometryCollection.Count = 1 Then
                '不是按图幅合并
                Me.lbMainMessage.Text = "总的进度：    正在进行图号为：" & Me.m_ClipMapNoCollection.Item(1) & " 处理工作..."
                Me.lbMainMessage.Refresh()

                pPolygon = Me.m_ClipgeometryCollection.Item(1)
                Me.ProgressBar1.Value = 0
                Me.ProgressBar1.Step = 1
                Me.ProgressBar1.Minimum = 0
                ' One progress step per layer; PickupByOneClipGeometry resets this range again
                ' when feature layers are present.
                Me.ProgressBar1.Maximum = Me.m_pFeatureLayerCollection.Count + Me.m_pRasterLayerCollection.Count
                Me.lbMainMessage.Refresh()
                If Me.optSHP.Checked = True Then
                    outputFileName = Me.TextBox1.Text & "\" & Me.m_ClipMapNoCollection.Item(1)
                ElseIf Me.optMDB.Checked = True Then
                    outputFileName = Me.TextBox1.Text & "\" & Me.m_ClipMapNoCollection.Item(1) & ".mdb"
                ElseIf Me.optFileGDB.Checked = True Then
                    outputFileName = Me.TextBox1.Text & "\" & Me.m_ClipMapNoCollection.Item(1) & ".gdb"
                ElseIf Me.optFileDXF.Checked = True Then
                    outputFileName = Me.TextBox1.Text & "\" & Me.m_ClipMapNoCollection.Item(1) & ".dxf"
                End If

                Call Me.PickupByOneClipGeometry(pPolygon, outputFileName, Me.m_ClipMapNoCollection.Item(1))

            Else
                Dim tCurrentMapNumber1 As String = ""
                '是按图幅合并

                Me.ProgressBar1.Value = 0
                Me.ProgressBar1.Step = 1
                Me.ProgressBar1.Minimum = 0
                Me.ProgressBar1.Maximum = Me.m_pFeatureLayerCollection.Count + Me.m_pRasterLayerCollection.Count
                Me.lbMainMessage.Text = "总的进度：    正在进行图号的合并。"
                Me.lbMainMessage.Refresh()
                ' Merging unions the sheet polygons one by one with ITopologicalOperator and joins
                ' their numbers with "、" for the report. The single result goes to the path in
                ' TextBox1, with an empty suffix so raster names get no map number.
                If Me.chbFeatureUnion.Checked Then
                    pPolygon = Nothing

                    For Id = 1 To Me.m_ClipgeometryCollection.Count
                        Dim pCombinePolygon As IPolygon = Me.m_ClipgeometryCollection.Item(Id)
                        If tCurrentMapNumber1 = "" Then
                            tCurrentMapNumber1 = Me.m_ClipMapNoCollection(Id)
                        Else
                            tCurrentMapNumber1 = tCurrentMapNumber1 & "、" & Me.m_ClipMapNoCollection(Id)
                        End If
                        If Not (pPolygon Is Nothing) Then
                            Dim pTopologicalOperator As ITopologicalOperator
                            pTopologicalOperator = pPolygon
                            pPolygon = pTopologicalOperator.Union(pCombinePolygon)
                        Else
                            pPolygon = pCombinePolygon
                        End If
                    Next
                    Me.lstReport.Items.Add("***********************开始进行图号为 " & tCurrentMapNumber1 & " 数据合并...")
                    Me.lbMainMessage.Text = "总的进度：    正在进行数据的提取..."
                    Me.lbMainMessage.Refresh()
                    outputFileName = Trim(Me.TextBox1.Text)
                    Call Me.PickupByOneClipGeometry(pPolygon, outputFileName, "")
                Else
                    Me.ProgressBar1.Value = 0
                    Me.ProgressBar1.Step = 1
                    Me.ProgressBar1.Minimum = 0
                    ' Per-sheet range is (feature layers + raster layers) × sheets. For example, 3
                    ' feature layers, 1 raster and 4 sheets give 16, although each call resets the
                    ' bar when feature layers exist.
                    Me.ProgressBar1.Maximum = Me.m_pFeatureLayerCollection.Count * Me.m_ClipgeometryCollection.Count + Me.m_pRasterLayerCollection.Count * Me.m_ClipgeometryCollection.Count
                    For Id = 1 To Me.m_ClipgeometryCollection.Count
                        tCurrentMapNumber1 = Me.m_ClipMapNoCollection.Item(Id)
                        Me.lstReport.Items.Add("***********************开始进行图号为 " & tCurrentMapNumber1 & " 数据提取...")
                        Me.lbMainMessage.Text = "总的进度：    正在进行图号为 " & tCurrentMapNumber1 & " 数据提取..."
                        Me.lbMainMessage.Refresh()
                        pPolygon = Me.m_ClipgeometryCollection.Item(Id)
                        ' Same naming as the single-sheet case, repeated for each sheet in list
                        ' order with its own map number.
                        If Me.optSHP.Checked = True Then
                            outputFileName = Me.TextBox1.Text & "\" & tCurrentMapNumber1
                        ElseIf Me.optMDB.Checked = True Then
                            outputFileName = Me.TextBox1.Text & "\" & tCurrentMapNumber1 & ".mdb"
                        ElseIf Me.optFileGDB.Checked = True Then
                            outputFileName = Me.TextBox1.Text & "\" & tCurrentMapNumber1 & ".gdb"
                        ElseIf Me.optFileDXF.Checked = True Then
                            outputFileName = Me.TextBox1.Text & "\" & tCurrentMapNumber1 & ".dxf"
                        End If


                        Call Me.PickupByOneClipGeometry(pPolygon, outputFileName, tCurrentMapNumber1)

                    Next Id
                End If

            End If



            pDateTime2 = Now()
            ' Elapsed time in whole seconds between the start of the run and the end of the last
            ' extraction.
            pTimeSpan = DateDiff(DateInterval.Second, pDateTime1, pDateTime2)
            MsgBox("数据转换完成。共花费时间：" & pTimeSpan & " 秒。    请按确定保存转换日志", MsgBoxStyle.Information, "信息")
            ' A failure while saving the log is reported on its own and does not stop the form
            ' from closing.
            Try

                Me.SaveFileDialog1.Title = "请输入要输出的日志文件名"
                Me.SaveFileDialog1.Filter = "文本文件(*.txt)|*.txt"
                Me.SaveFileDialog1.FileName = ""
                If Me.SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Dim truckFile As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Me.SaveFileDialog1.FileName, False)
                    Dim j As Long
                    For j = 0 To Me.lstReport.Items.Count - 1
                        truckFile.WriteLine(Me.lstReport.Items.Item(j))
                    Next j
                    truckFile.Close()
                End If
            Catch ex As Exception
                MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
            End Try

            Dim strInfo As String = ""
            strInfo = "按标准图幅裁切。"
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' Any other failure, including the update-name check, shows the message and leaves the
            ' wizard open.
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Clips every collected feature layer and then every raster layer to pClipPolygon.
    ''' sDatasetPathName is the shapefile folder, the .mdb, the .gdb or the .dxf target, and ss is
    ''' the map number appended to raster names (empty when merging). The Boolean is set to False on
    ''' failures, and callers ignore it. An exception logs a line to lstReport and skips the
    ''' remaining layers of this call.
    ''' </summary>
    Private Function PickupByOneClipGeometry(ByVal pClipPolygon As ESRI.ArcGIS.Geometry.IPolygon, ByVal sDatasetPathName As String, ByVal ss As String) As Boolean
        Dim bSucced As Boolean
        Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope

        Dim strInfo As String = ""
        Dim i As Integer
        Dim pFeatureLayerTemp As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Dim pLayerName As String
        Dim lPos As Long
        Dim pLayerQueryDef As clsFeatureClassQueryDef
        Dim sWhereClause As String

        Dim nFeatureCount As Long
        Try
            ' The envelope only feeds the coordinate ranges written into the status texts.
            pEnv = pClipPolygon.Envelope
            If Me.m_bHasFeatureLayer = True Then
                '选择了地物要素类

                Me.ProgressBar1.Step = 1
                Me.ProgressBar1.Minimum = 0
                Me.ProgressBar1.Value = 0
                ' One slot per raster when rasters follow the feature layers.
                If Me.m_bHasRaster = True Then
                    Me.ProgressBar1.Maximum = Me.m_pFeatureLayerCollection.Count + Me.m_pRasterLayerCollection.Count
                Else
                    Me.ProgressBar1.Maximum = Me.m_pFeatureLayerCollection.Count
                End If

                ' Shapefile branch: a new clsPickupSHP per layer, each writing one shapefile into
                ' the folder sDatasetPathName.
                If Me.optSHP.Checked = True Then

                    For i = 1 To Me.m_pFeatureLayerCollection.Count

                        '输出SHP
                        pFeatureLayerTemp = Me.m_pFeatureLayerCollection.Item(i)
                        Me.ProgressBar1.Value = Me.ProgressBar1.Value + 1
                        Me.lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayerTemp.Name & "..."
                        Me.ProgressBar1.Refresh()
                        Me.lbMainMessage.Refresh()
                        ' The where clause from ListBox2_DoubleClick is applied when one exists;
                        ' an empty clause is passed otherwise.
                        pLayerQueryDef = GetLayerQueryDefByLayerName(Me.m_pLayerQueryDefs, pFeatureLayerTemp.Name)
                        If pLayerQueryDef Is Nothing Then
                            sWhereClause = ""
                        Else
                            sWhereClause = pLayerQueryDef.m_WhereClause
                        End If
                        pDataset = pFeatureLayerTemp
                        pLayerName = pDataset.BrowseName

                        ' Keeps the text after the first dot of the dataset name, so "owner.Roads"
                        ' becomes "Roads". With no dot InStr returns 0 and Mid from 1 keeps the
                        ' whole name.
                        lPos = InStr(1, pLayerName, ".")
                        pLayerName = Mid(pLayerName, lPos + 1)
                        Dim pClipSHP As New clsPickupSHP
                        bSucced = pClipSHP.ClipInFC2OutFC(pFeatureLayerTemp, sDatasetPathName, pLayerName, pClipPolygon, sWhereClause, Me.m_pSpatialReference, Me.OptionUpdate.Checked, Me.lstReport, Me.lbLayerMessage, Me.ProgressBar2, nFeatureCount)
                        If Not bSucced Then
                            PickupByOneClipGeometry = False
                        Else
                            Dim DirectoryInfoTemp As New DirectoryInfo(sDatasetPathName)
                            Dim pFileInfo As FileInfo
                            Dim nLen As Long
                            ' Adds up the sizes of all files in the folder that share the layer's
                            ' base name, which are the parts of the shapefile just written.
                            For Each pFileInfo In DirectoryInfoTemp.GetFiles
                                If System.IO.Path.GetFileNameWithoutExtension(pFileInfo.Name) = pLayerName Then
                                    nLen = nLen + pFileInfo.Length
                                End If
                            Next
                            ' Long division by 1000 rounds the quotient back to a Long with
                            ' banker's rounding, so 2500 bytes become 2.
                            nLen = nLen / 1000

                            strInfo = "按标准图幅裁切到Shp成功。图层名：" & pLayerName & "范围: XMin =" & Format(pEnv.XMin, "########.####") & ",YMin =" & Format(pEnv.YMin, "########.####") & ",XMax =" & Format(pEnv.XMax, "########.####") & ",YMax = " & Format(pEnv.YMax, "########.####")
                        End If
                    Next

                ElseIf Me.optMDB.Checked = True Then


                    Dim nMDBLen As Long = 0
                    Dim pClipMDB As clsPickupMDB

                    pClipMDB = New clsPickupMDB
                    For i = 1 To Me.m_pFeatureLayerCollection.Count
                        '输出到个人空间数据库
                        pFeatureLayerTemp = Me.m_pFeatureLayerCollection.Item(i)
                        Me.ProgressBar1.Value = Me.ProgressBar1.Value + 1
                        Me.lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayerTemp.Name & "..."
                        Me.ProgressBar1.Refresh()
                        Me.lbMainMessage.Refresh()

                        pLayerQueryDef = GetLayerQueryDefByLayerName(Me.m_pLayerQueryDefs, pFeatureLayerTemp.Name)
                        If pLayerQueryDef Is Nothing Then
                            sWhereClause = ""
                        Else
                            sWhereClause = pLayerQueryDef.m_WhereClause
                        End If
                        pDataset = pFeatureLayerTemp
                        pLayerName = pDataset.BrowseName

                        lPos = InStr(1, pLayerName, ".")
                        pLayerName = Mid(pLayerName, lPos + 1)


                        bSucced = pClipMDB.ClipInFC2OutFC(pFeatureLayerTemp, sDatasetPathName, pLayerName, pClipPolygon, sWhereClause, Me.m_pSpatialReference, Me.OptionUpdate.Checked, Me.lstReport, Me.lbLayerMessage, Me.ProgressBar2, nFeatureCount)
                        If Not bSucced Then
                            PickupByOneClipGeometry = False
                        End If
                        nMDBLen = nMDBLen + nFeatureCount

                        pFeatureLayerTemp = Nothing
                    Next i
                    pClipMDB = Nothing

                    Dim pFileInfoTemp As FileInfo = New FileInfo(sDatasetPathName)
                    ' The summed feature counts are replaced by the size of the .mdb file itself.
                    nMDBLen = pFileInfoTemp.Length

                    nMDBLen = nMDBLen / 1000

                    ' After the For loop i is Count + 1, so i - 1 is the number of layers
                    ' processed; for 3 layers i ends at 4 and the text shows 3.
                    strInfo = "按标准图幅裁切数据到MDB文件成功。提取图层数：" & i - 1 & "。"


                ElseIf Me.optFileGDB.Checked = True Then


                    Dim nFGDBLen As Long = 0
                    Dim pClipFGDB As clsPickupFGDB

                    For i = 1 To Me.m_pFeatureLayerCollection.Count
                        '输出到个人空间数据库
                        pFeatureLayerTemp = Me.m_pFeatureLayerCollection.Item(i)
                        Me.ProgressBar1.Value = Me.ProgressBar1.Value + 1
                        Me.lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayerTemp.Name & "..."
                        Me.ProgressBar1.Refresh()
                        Me.lbMainMessage.Refresh()

                        pLayerQueryDef = GetLayerQueryDefByLayerName(Me.m_pLayerQueryDefs, pFeatureLayerTemp.Name)
                        If pLayerQueryDef Is Nothing Then
                            sWhereClause = ""
                        Else
                            sWhereClause = pLayerQueryDef.m_WhereClause
                        End If
                        pDataset = pFeatureLayerTemp
                        pLayerName = pDataset.BrowseName

                        lPos = InStr(1, pLayerName, ".")
                        pLayerName = Mid(pLayerName, lPos + 1)

                        pClipFGDB = New clsPickupFGDB
                        bSucced = pClipFGDB.ClipInFC2OutFC(pFeatureLayerTemp, sDatasetPathName, pLayerName, pClipPolygon, sWhereClause, Me.m_pSpatialReference, Me.OptionUpdate.Checked, Me.lstReport, Me.lbLayerMessage, Me.ProgressBar2, nFeatureCount)
                        If Not bSucced Then
                            PickupByOneClipGeometry = False
                        End If
                        nFGDBLen = nFGDBLen + nFeatureCount
                    Next i

                    Dim pFileInfoTemp As DirectoryInfo = New DirectoryInfo(sDatasetPathName)
                    Dim pFileInfo As FileInfo
                    nFGDBLen = 0
                    ' GetFiles is not recursive, so only files directly inside the .gdb directory
                    ' are counted in this size.
                    For Each pFileInfo In pFileInfoTemp.GetFiles
                        nFGDBLen = nFGDBLen + pFileInfo.Length
                    Next

                    nFGDBLen = nFGDBLen / 1000

                    strInfo = "按标准图幅裁切数据到MDB文件成功。提取图层数：" & i - 1 & "。"
                    'DXF文件输出按不按图层输出

                ElseIf Me.optFileDXF.Checked Then
                    ' Non-exploded DXF: clipped features are first written by Write2DXFEx into a
                    ' scratch geodatabase, and mpCDistConvert then converts that database to the
                    ' target file. mpCDistConvert is set only by optCut_Click, so that dialog must
                    ' have been confirmed before this runs.
                    If bolExpDXF = False Then

                        Dim pScratchWorkspaceFactory As IScratchWorkspaceFactory
                        pScratchWorkspaceFactory = New ScratchWorkspaceFactory
                        Dim pScratchWorkspace As IWorkspace
                        pScratchWorkspace = pScratchWorkspaceFactory.CreateNewScratchWorkspace()
                        Dim strMDBPath As String = pScratchWorkspace.PathName
                        ' One extra progress slot is reserved for the conversion step, and it is
                        ' filled by setting Value to Maximum once conversion returns.
                        ProgressBar1.Maximum += 1
                        Dim pClipDXF As New clsPickupDXF
                        pClipDXF.m_pLayerQueryDefs = Me.m_pLayerQueryDefs
                        pClipDXF.m_pMap = m_pMap
                        pClipDXF.m_pPolygon = pClipPolygon
                        pClipDXF.Write2DXFEx(Me.m_pFeatureLayerCollection, pClipPolygon, Me.m_pSpatialReference, strMDBPath, lstReport, lbLayerMessage, lbMainMessage, ProgressBar1, ProgressBar2)
                        'MDB转换成DXF
                        mpCDistConvert.StrMDB = strMDBPath
                        mpCDistConvert.StrFile = sDatasetPathName
                        bSucced = mpCDistConvert.ConvertMdb2Dwg(Me.lbMainMessage, Me.ProgressBar2)
                        ProgressBar1.Value = ProgressBar1.Maximum
                        If Not bSucced Then
                            PickupByOneClipGeometry = False
                        End If
                        pScratchWorkspaceFactory = Nothing
                        pScratchWorkspace = Nothing
                    Else
                        Dim pScratchWorkspaceFactory As IScratchWorkspaceFactory
                        pScratchWorkspaceFactory = New ScratchWorkspaceFactory
                        Dim pScratchWorkspace As IWorkspace
                        pScratchWorkspace = pScratchWorkspaceFactory.CreateNewScratchWorkspace()

                        Dim strMDBPath As String = pScratchWorkspace.PathName
                        Dim pClipDXF As New clsPickupDXF

                        pClipDXF.m_pLayerQueryDefs = Me.m_pLayerQueryDefs
                        pClipDXF.m_pMap = m_pMap
                        pClipDXF.m_pPolygon = pClipPolygon
                        pClipDXF.m_pDXFTemplete = m_pDXFTemplete
                        pClipDXF.sScale = sScale
                        pClipDXF.sCodeName = sCode
                        pClipDXF.Write2DXF(Me.m_pFeatureLayerCollection, pClipPolygon, Me.m_pSpatialReference, strMDBPath, lstReport, lbLayerMessage, lbMainMessage, ProgressBar1, ProgressBar2, pScratchWorkspace)

                        bSucced = Utilities.writeDXF(pScratchWorkspace, sDXFpath, sDatasetPathName, lbMainMessage, ProgressBar1, lbLayerMessage, ProgressBar2)
                        If Not bSucced Then
                            PickupByOneClipGeometry = False
                        End If
                    End If

                End If

            End If
            ' Each raster layer is clipped separately after the vector layers, into the folder
            ' given in txtImageFileName.
            For i = 1 To Me.m_pRasterLayerCollection.Count

                Dim pRasterLayer As IRasterLayer
                pRasterLayer = Me.m_pRasterLayerCollection.Item(i)

                Dim clipRasterFileName As String
                Dim clipRaster As String
                Dim pClipRasterDateSet As ESRI.ArcGIS.Geodatabase.IRasterDataset
                Dim longfilesize As Long
                Try
                    ' Value may already equal Maximum, for example after the DXF branch fills the
                    ' bar, so the increment can go out of range; the empty Catch keeps that from
                    ' stopping the raster.
                    Me.ProgressBar1.Value = Me.ProgressBar1.Value + 1
                Catch ex As Exception : End Try

                Me.lbMainMessage.Text = "开始进行栅格图层数据的提取..."
                Me.ProgressBar1.Refresh()
                Me.lbMainMessage.Refresh()
                Dim imgFormatTemp As String = ""

                ' Output name is the layer name without extension and without its first dotted
                ' prefix, plus "_" and the map number. Example: "dem.tif" with ss "N" gives
                ' "dem_N".
                clipRasterFileName = System.IO.Path.GetFileNameWithoutExtension(pRasterLayer.Name)
                lPos = InStr(1, clipRasterFileName, ".")
                clipRasterFileName = Mid(clipRasterFileName, lPos + 1)

                If Not (ss = "") Then
                    clipRasterFileName = clipRasterFileName & "_" & ss
                End If

                ' Index 0 writes TIFF (.tif), 1 writes GRID with no extension, and 2 writes
                ' IMAGINE (.img). Any other index leaves the format empty and the name without the
                ' folder.
                Select Case (Me.ComboBox1.SelectedIndex)
                    Case 0
                        imgFormatTemp = "TIFF"
                        clipRasterFileName = Me.txtImageFileName.Text & "\" & clipRasterFileName & ".tif"
                    Case 1
                        clipRasterFileName = Me.txtImageFileName.Text & "\" & clipRasterFileName
                        imgFormatTemp = "GRID"
                    Case 2
                        clipRasterFileName = Me.txtImageFileName.Text & "\" & clipRasterFileName & ".img"
                        imgFormatTemp = "IMAGINE Image"
                End Select

                ' The cell size is passed as the text of txtXStep, which the user may have edited.
                ' A Nothing result counts as a failure of this raster.
                pClipRasterDateSet = mdlRasterPickup.ClipRaster(pRasterLayer, pClipPolygon, clipRasterFileName, imgFormatTemp, Me.txtXStep.Text, Me.m_pSpatialReference, Me.lstReport)
                If Not (pClipRasterDateSet Is Nothing) Then
                    If imgFormatTemp = "TIFF" Or imgFormatTemp = "IMAGINE Image" Then
                        Dim FileInfoTemp As FileInfo
                        FileInfoTemp = New FileInfo(clipRasterFileName)
                        longfilesize = FileInfoTemp.Length
                    ElseIf imgFormatTemp = "GRID" Then

                        Dim DirectoryInfoTemp As New DirectoryInfo(Me.txtImageFileName.Text)
                        Dim pFileInfo As FileInfo
                        For Each pFileInfo In DirectoryInfoTemp.GetFiles
                            If System.IO.Path.GetFileNameWithoutExtension(pFileInfo.Name) = clipRasterFileName Then
                                longfilesize = longfilesize + pFileInfo.Length
                            End If
                        Next

                    End If
                    longfilesize = longfilesize / 1000
                    clipRaster = "按标准图幅裁切数据到" & imgFormatTemp & "图像成功。范围: XMin =" & Format(pEnv.XMin, "########.####") & ",YMin =" & Format(pEnv.YMin, "########.####") & ",XMax =" & Format(pEnv.XMax, "########.####") & ",YMax = " & Format(pEnv.YMax, "########.####")
                Else
                    PickupByOneClipGeometry = False
                End If
            Next i
        Catch ex As Exception
            Me.lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Designer constructor. m_pMap stays unset, and Load reads m_pMap.LayerCount.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        '此调用是由 Windows 窗体设计器所必需的。 
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
    End Sub

    ''' <summary>
    ''' Constructor used with a map. The output coordinate system starts as the map's own spatial
    ''' reference.
    ''' </summary>
    Public Sub New(ByVal pmap As IMap)
        InitializeComponent()
        Me.m_pMap = pmap
        Me.m_pSpatialReference = Me.m_pMap.SpatialReference
    End Sub

    ''' <summary>
    ''' Chooses the folder for clipped rasters. Next follows whether a non-blank folder is shown.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Me.FolderBrowserDialog1.Description = "请选择要保存的图像的目录名。"
        If Me.FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.txtImageFileName.Text = Me.FolderBrowserDialog1.SelectedPath
        End If

        If Trim(txtImageFileName.Text) = "" Then
            WizardControl1.NextButtonEnabled = False
        Else
            WizardControl1.NextButtonEnabled = True
        End If

    End Sub

    ''' <summary>
    ''' Shared by both radio buttons: the update project name can be entered only while OptionOutput
    ''' is not checked.
    ''' </summary>
    Private Sub OptionOutput_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptionOutput.CheckedChanged, OptionUpdate.CheckedChanged
        Me.Label11.Enabled = Not Me.OptionOutput.Checked
        Me.tbUpdateProjectName.Enabled = Not Me.OptionOutput.Checked
    End Sub

    ''' <summary>
    ''' Shapefiles force plain output mode, block the update option and the DXF settings, and clear
    ''' any DXF configuration gate.
    ''' </summary>
    Private Sub optSHP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSHP.Click
        Me.OptionOutput.Checked = True
        Me.OptionUpdate.Enabled = False
        Me.GBoxDXF.Enabled = False
        Me.WizardControl1.NextButtonEnabled = True
        Me.bolStrikeDXF = True
    End Sub

    ''' <summary>
    ''' MDB output allows update mode but leaves the current output/update choice untouched.
    ''' </summary>
    Private Sub optMDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMDB.Click
        Me.OptionUpdate.Enabled = True
        Me.GBoxDXF.Enabled = False
        Me.WizardControl1.NextButtonEnabled = True
        Me.bolStrikeDXF = True
    End Sub

    ''' <summary>
    ''' File geodatabase output resets to plain output mode while still allowing update mode to be
    ''' picked.
    ''' </summary>
    Private Sub optFileGDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileGDB.Click
        Me.OptionOutput.Checked = True
        Me.OptionUpdate.Enabled = True
        Me.GBoxDXF.Enabled = False
        Me.WizardControl1.NextButtonEnabled = True
        Me.bolStrikeDXF = True
    End Sub

    '输出模板问题
    Private Sub optOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOut.Click
        ' Asks for the template, scale and code used by the exploded DXF branch. On rejection the
        ' option is unchecked and Next is blocked. On confirmation the values are stored and Next
        ' opens only if an output path is already entered.
        Dim frmDxfFlag As New FrmStrikeCondition
        frmDxfFlag.ShowDialog()
        If frmDxfFlag.diaglogResult = False Then
            optOut.Checked = False
            Me.bolStrikeDXF = False
            Me.WizardControl1.NextButtonEnabled = False
        Else
            Me.sDXFpath = frmDxfFlag.sDXFPath
            Me.sScale = frmDxfFlag.sScale
            Me.sCode = frmDxfFlag.sCode
            Me.bolStrikeDXF = True
            If Me.TextBox1.Text <> "" Then
                Me.WizardControl1.NextButtonEnabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the same DXF-group, Next and bolStrikeDXF states as optFileDXF_Click, without changing
    ''' the label or the output mode.
    ''' </summary>
    Private Sub optFileDXF_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.GBoxDXF.Enabled = True
        Me.WizardControl1.NextButtonEnabled = False
        Me.bolStrikeDXF = False

    End Sub

    ''' <summary>
    ''' Choosing DXF blocks Next and clears bolStrikeDXF until optOut or optCut confirms a
    ''' configuration. Update mode is not offered for DXF.
    ''' </summary>
    Private Sub optFileDXF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileDXF.Click
        Me.Label9.Text = "输入要输出文件名称："
        Me.OptionOutput.Checked = True
        Me.OptionUpdate.Enabled = False
        Me.GBoxDXF.Enabled = True
        Me.WizardControl1.NextButtonEnabled = False
        Me.bolStrikeDXF = False
    End Sub

    ''' <summary>
    ''' Creates a fresh CDistConvert, lets frmConvertSetting configure it, then keeps the dialog's
    ''' object. Cancel or a failed bCheckValid unchecks the option and blocks Next. Success sets
    ''' bolStrikeDXF and enables Next when TextBox1 is not empty. Exceptions are swallowed.
    ''' </summary>
    Private Sub optCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCut.Click
        Try

            WizardControl1.NextButtonEnabled = False
            Dim dlg As New frmConvertSetting
            mpCDistConvert = New CDistConvert

            dlg.InitForm(mpCDistConvert)
            dlg.ShowDialog(Me)

            If dlg.DialogResult = DialogResult.Cancel Then
                optCut.Checked = False
                Me.bolStrikeDXF = False
                Me.WizardControl1.NextButtonEnabled = False
                Exit Sub
            End If
            mpCDistConvert = dlg.DistConvertObject
            '检查配置的有效性
            If bCheckValid() = False Then
                optCut.Checked = False
                Me.bolStrikeDXF = False
                Me.WizardControl1.NextButtonEnabled = False
                Exit Sub
            End If

            Me.bolStrikeDXF = True
            If Not String.IsNullOrEmpty(TextBox1.Text) Then
                WizardControl1.NextButtonEnabled = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' 检查设置的有效性
    ''' </summary>
    Private Function bCheckValid() As Boolean
        ' Valid means a converter exists, a DWG template path is set, and the extension table
        ' name, m_ipExtend and m_ipTable are all present. Any exception counts as invalid.
        Try

            If mpCDistConvert Is Nothing Then
                Return False
            End If
            If (String.IsNullOrEmpty(mpCDistConvert.StrModal)) Then
                MsgBox("dwg模板文件未设置!", MsgBoxStyle.Information, "提示")
                Return False
            End If
            ' With Or, all three conditions are evaluated; any single missing piece rejects the
            ' configuration.
            If String.IsNullOrEmpty(mpCDistConvert.m_strTable) Or mpCDistConvert.m_ipExtend Is Nothing Or mpCDistConvert.m_ipTable Is Nothing Then
                MsgBox("扩展属性MDB未设置或设置不正确!", MsgBoxStyle.Information, "提示")
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


End Class
