Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.GeoAnalyst
Imports ESRI.ArcGIS.GeoDatabaseUI

''' <summary>
''' Five-step wizard: layers, extent and buffer, vector output, raster output, finish. Steps that do
''' not apply to the chosen layers are skipped both ways.
''' </summary>
Public Class frmDrawObjectClip

    ''' <summary>
    ''' Per-run settings. m_bInit guards the TextChanged handlers, and bolStrikeDXF gates Next when
    ''' DXF is chosen.
    ''' </summary>
    Private m_bShapeUnion As Boolean
    ''' <summary>
    ''' Set once in InitForm. GetSelectedLayer and ListBox2_DoubleClick resolve list entries against
    ''' it by layer name, and both DXF branches hand it to the DXF writer. Public, so a caller can
    ''' read it after the wizard closes.
    ''' </summary>
    Public m_pMap As IMap
    ''' <summary>
    ''' Mirrors TextBox1 each time Button5_Click runs. It is the public copy of the vector output
    ''' path, whether that path is a folder or a file.
    ''' </summary>
    Public StrPathName As String
    ''' <summary>
    ''' VB Collection, so indices start at 1. GetSelectedLayer empties and refills it each time the
    ''' layer step is left. Its Count is part of every progress maximum, and the raster loop in
    ''' PickupByOneClipGeometry walks it.
    ''' </summary>
    Private m_pRasterLayerCollection As New Collection
    ''' <summary>
    ''' Holds the chosen feature layers as ILayer objects in output-list order. It is refilled
    ''' together with the raster collection. The DXF converter branch passes the whole collection to
    ''' Write2DXFEx in one call instead of looping per layer.
    ''' </summary>
    Private m_pFeatureLayerCollection As New Collection
    ''' <summary>
    ''' Captured from the map in InitForm and reused everywhere else. Clip envelopes are projected
    ''' into it, rasters are compared against it, and every writer and ClipRaster receives it as the
    ''' output reference.
    ''' </summary>
    Private m_pSpatialReference As ISpatialReference
    ''' <summary>
    ''' Both start False and are recomputed by GetSelectedLayer. The Next and Back handlers read
    ''' them to skip steps, and PickupByOneClipGeometry reads m_bHasFeatureLayer to decide whether
    ''' any vector output is written.
    ''' </summary>
    Private m_bHasRaster As Boolean, m_bHasFeatureLayer As Boolean
    ''' <summary>
    ''' m_pPixelType is the value the Select in GetSelectedLayer reads to suggest TIFF or GRID for
    ''' raster output.
    ''' </summary>
    Private NoDataValue As Double, m_pPixelType As Integer
    ''' <summary>
    ''' Starts True so the coordinate and buffer TextChanged handlers return at once while the
    ''' designer and InitForm fill the boxes. InitForm clears it once all boxes hold their final
    ''' values.
    ''' </summary>
    Private m_bInit As Boolean = True
    ''' <summary>
    ''' Copied from the InitForm argument. When True, the buffer box must be checked with a value
    ''' above 0 before Next is allowed on the extent step.
    ''' </summary>
    Public m_MustBuffer As Boolean
    ''' <summary>
    ''' Index i here pairs with index i in m_FeatureOIDCollection. pickupData reads both at the same
    ''' position, so the two collections must keep the same length and order.
    ''' </summary>
    Private m_ClipgeometryCollection As Collection   '要过滤的选择区的集合
    Private m_FeatureOIDCollection As Collection     '要过滤的选择区对象OID集合
    ''' <summary>
    ''' Holds clsFeatureClassQueryDef objects, each keyed by layer display name.
    ''' ListBox2_DoubleClick adds to it, the vector writers look up their where clause in it, and
    ''' both DXF branches receive the whole collection.
    ''' </summary>
    Private m_pLayerQueryDefs As New Collection      '定义查询的图层集合
    ''' <summary>
    ''' Passed only to the direct-DXF writer as its template. Nothing else on this form reads it.
    ''' </summary>
    Private m_pDXFTemplete As New clsDXFTemplete
    ''' <summary>
    ''' Stays Nothing until optCut_Click creates it. bCheckValid returns False while it is Nothing.
    ''' The converter branch of the DXF output sets its source and target paths, then calls
    ''' ConvertMdb2Dwg on it.
    ''' </summary>
    Private mpCDistConvert As CDistConvert
    ''' <summary>
    ''' pickupData sets this from optOut at the start of every run. Its value therefore reflects the
    ''' radio button state at Finish, not an earlier warning.
    ''' </summary>
    Private bolExpDXF As Boolean = False '记录输出成为DXF的时候是否显示过一个警告框
    ''' <summary>
    ''' Together with sScale and sCode, this is filled from FrmStrikeCondition in optOut_Click and
    ''' used only by the direct-DXF branch.
    ''' </summary>
    Private sDXFpath As String
    Private sScale As String
    Private sCode As String '图号
    ''' <summary>
    ''' Only the DXF Click handlers and their cancel paths set it to False. Button5_Click will not
    ''' enable Next while it is False, so a DXF path alone is not enough to move on.
    ''' </summary>
    Private bolStrikeDXF As Boolean = True '默认调皮可输出的内容，即非DXF

    ''' <summary>
    ''' Going back mirrors the skips made going forward. From the raster step the vector step is
    ''' passed over when no feature layer was chosen, and from the finish step the raster step is
    ''' passed over when there is no raster.
    ''' </summary>
    Private Sub WizardControl1_BackButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardClickEventArgs) _
    Handles WizardControl1.BackButtonClick
        Try
            ' A move back to an earlier step re-enables Next. A disabled state left over from the
            ' later step then cannot block a step whose checks were already met.
            WizardControl1.NextButtonEnabled = True
            ' Step indices are 0 layers, 1 extent, 2 vector output, 3 raster output and 4 finish.
            ' Only 3 and 4 can have a neighbouring step that was skipped going forward.
            Select Case sender.CurrentStepIndex
                Case 3
                    If m_bHasFeatureLayer = False Then
                        sender.CurrentStepIndex -= 1
                    End If
                Case 4
                    If m_bHasRaster = False Then
                        sender.CurrentStepIndex -= 1
                    End If
            End Select

        Catch ex As Exception
            ' Any error only shows its message. The wizard stays on whatever step the control has
            ' reached.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub WizardControl1_CancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles WizardControl1.CancelButtonClick
        ' Closes only on Yes; any other answer leaves the wizard where it was.
        If MsgBox("确定要退出吗?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "确认退出") = MsgBoxResult.Yes Then Me.Close()
    End Sub

    Private Sub WizardControl1_ContextMenuChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles WizardControl1.ContextMenuChanged
    End Sub

    Private Sub WizardControl1_FinishButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles WizardControl1.FinishButtonClick
        ' Finish starts the extraction with the settings from all steps.
        pickupData()
    End Sub

    Private Sub WizardControl1_NextButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardNextButtonClickEventArgs) _
    Handles WizardControl1.NextButtonClick
        ' Each case runs while CurrentStepIndex still points at the step being left. The
        ' NextButtonEnabled value it sets describes the step that is shown next, including any
        ' extra step added here.
        Try
            ' The button text is reset to the plain Next label on every forward move.
            WizardControl1.NextButtonText = "下一步"
            Select Case sender.CurrentStepIndex

                ' Leaving the layer step. GetSelectedLayer must run first, because the skip logic
                ' in later steps reads m_bHasFeatureLayer and m_bHasRaster.
                Case 0
                    '如果是无模板的空间面状数据，需要输入外扩范围才可以给出下一步（下一步是选择保存路径）
                    Call GetSelectedLayer()

                    ' After this pair the union checkbox is visible from the extent step onward,
                    ' even though InitForm hides it.
                    chbFeatureUnion.Visible = False
                    chbFeatureUnion.Visible = True
                    ' Nothing here cancels the move; these checks only decide whether Next is
                    ' enabled on the extent step. All four values at 0 is the untouched
                    ' typed-coordinate default, and it keeps Next disabled.
                    If IsNumeric(txtXMax.Text) And IsNumeric(txtXMin.Text) And IsNumeric(txtYMax.Text) And IsNumeric(txtYMin.Text) Then
                        If CDbl(txtXMax.Text) = 0 And CDbl(txtXMin.Text) = 0 And CDbl(txtYMax.Text) = 0 And CDbl(txtYMin.Text) = 0 Then
                            WizardControl1.NextButtonEnabled = False
                            Exit Sub
                        End If
                        ' Equal min and max pass this check, so XMin = XMax = 5 still enables Next
                        ' here. The TextChanged handlers need max strictly greater than min.
                        If CDbl(txtXMax.Text) < CDbl(txtXMin.Text) Or CDbl(txtYMax.Text) < CDbl(txtYMin.Text) Then
                            WizardControl1.NextButtonEnabled = False
                            Exit Sub
                        End If

                        ' When the caller requires a buffer, Next stays off until the buffer box
                        ' is checked and holds a number.
                        If m_MustBuffer Then
                            If chkScale.Checked And IsNumeric(txtScale.Text) Then
                                WizardControl1.NextButtonEnabled = True
                            Else
                                WizardControl1.NextButtonEnabled = False
                            End If

                        Else
                            WizardControl1.NextButtonEnabled = True
                        End If
                    Else
                        WizardControl1.NextButtonEnabled = False
                    End If
                ' Leaving the extent step. With no feature layers, the vector settings step is
                ' skipped and the raster folder decides Next.
                Case 1 '矢量数据输出设置/图像输出
                    If m_bHasFeatureLayer = False Then
                        sender.CurrentStepIndex += 1
                        If Trim(txtImageFileName.Text) = "" Then
                            WizardControl1.NextButtonEnabled = False
                            Exit Sub
                        Else
                            WizardControl1.NextButtonEnabled = True
                            Exit Sub
                        End If
                    End If
                    ' With feature layers chosen, the vector step comes next. Its output path in
                    ' TextBox1 decides Next, and a blank or whitespace-only path keeps Next off.
                    If Trim(TextBox1.Text) = "" Then
                        WizardControl1.NextButtonEnabled = False
                        Exit Sub
                    Else
                        WizardControl1.NextButtonEnabled = True
                        Exit Sub
                    End If
                ' Leaving the vector step. With only feature layers, the raster step is skipped
                ' and the finish step comes next.
                Case 2 '输出选项/输出完成
                    If m_bHasFeatureLayer = True And m_bHasRaster = False Then
                        sender.CurrentStepIndex += 1
                    Else
                        ' Rasters are present, so the raster step follows. Its image folder
                        ' decides Next, and Trim makes a whitespace-only folder count as empty.
                        If Trim(txtImageFileName.Text) = "" Then
                            WizardControl1.NextButtonEnabled = False
                        Else
                            WizardControl1.NextButtonEnabled = True
                        End If
                    End If
                Case 3 '输出选项/输出完成
                    ' Leaving the raster step for the finish step. Finish is reachable only with
                    ' an image folder set.
                    If Trim(txtImageFileName.Text) = "" Then
                        WizardControl1.NextButtonEnabled = False
                    Else
                        WizardControl1.NextButtonEnabled = True
                    End If
                Case 4
            End Select

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves every selected layer to the output list. Index 0 is re-read each time because removing
    ''' an item shifts the rest and drops it from SelectedIndices.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOneIn1.Click
        Do While ListBox1.SelectedIndices.Count > 0
            ' The first selected index is read again before RemoveAt. Add and RemoveAt therefore
            ' act on the same item even though the indices shift after each removal.
            ListBox2.Items.Add(ListBox1.Items(ListBox1.SelectedIndices(0)))
            ListBox1.Items.RemoveAt(ListBox1.SelectedIndices(0))
        Loop
        ' The selection is cleared so no stale highlight remains. Move-one is then disabled below
        ' because nothing is selected.
        ListBox1.ClearSelected()

        ' Move-all stays usable only while the source list still has items.
        If ListBox1.Items.Count <> 0 Then
            cmdAllIn1.Enabled = True
        Else
            cmdAllIn1.Enabled = False
        End If
        cmdOneIn1.Enabled = False
        ' Whether Next is enabled follows the output list directly. For example, moving the last
        ' chosen layer back out disables it again.
        If ListBox2.Items.Count <> 0 Then
            cmdAllOut1.Enabled = True
            WizardControl1.NextButtonEnabled = True
        Else
            cmdAllOut1.Enabled = False
            ' Next needs at least one output layer.
            WizardControl1.NextButtonEnabled = False '未选择图层时不能点击下一步按钮
        End If
    End Sub

    ''' <summary>
    ''' Copies every item in list order, then clears the source in one step. Because ListBox1 is
    ''' empty afterwards, both move-in buttons are disabled.
    ''' </summary>
    Private Sub cmdAllIn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllIn1.Click
        Dim i As Integer
        For i = 0 To ListBox1.Items.Count - 1 Step 1
            ListBox2.Items.Add(ListBox1.Items(i))
        Next
        ListBox1.Items.Clear()
        cmdOneIn1.Enabled = False
        cmdAllIn1.Enabled = False
        ' Next depends on ListBox2 having any item, counting layers that were moved in earlier.
        If ListBox2.Items.Count <> 0 Then
            cmdAllOut1.Enabled = True
            WizardControl1.NextButtonEnabled = True
        Else
            cmdAllOut1.Enabled = False
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns every chosen layer to the source list. After Clear the output list is empty, so the
    ''' check below leaves Next disabled and the layer step cannot be passed.
    ''' </summary>
    Private Sub cmdAllOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllOut1.Click
        Dim i As Integer
        For i = 0 To ListBox2.Items.Count - 1 Step 1
            ListBox1.Items.Add(ListBox2.Items(i))
        Next
        ListBox2.Items.Clear()
        cmdOneOut1.Enabled = False
        cmdAllOut1.Enabled = False
        ' Move-all-in is enabled again because the source list now holds the returned layers.
        If ListBox1.Items.Count > 0 Then
            cmdAllIn1.Enabled = True
        Else
            cmdAllIn1.Enabled = False
        End If
        If ListBox2.Items.Count <> 0 Then
            WizardControl1.NextButtonEnabled = True
        Else
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    Private Sub cmdOneOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOneOut1.Click
        ' Same pattern as Button1_Click, in the other direction. Index 0 of the selection is
        ' re-read for each removal.
        Do While ListBox2.SelectedIndices.Count > 0
            ListBox1.Items.Add(ListBox2.Items(ListBox2.SelectedIndices(0)))
            ListBox2.Items.RemoveAt(ListBox2.SelectedIndices(0))
        Loop
        ListBox2.ClearSelected()
        If ListBox1.Items.Count <> 0 Then
            cmdAllIn1.Enabled = True
        Else
            cmdAllIn1.Enabled = False
        End If
        cmdOneOut1.Enabled = False
        ' Removing the last chosen layer here disables Next, and Next stays off until a layer is
        ' moved back in.
        If ListBox2.Items.Count <> 0 Then
            cmdAllOut1.Enabled = True
            WizardControl1.NextButtonEnabled = True
        Else
            cmdAllOut1.Enabled = False
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Only builds the designer controls. The form is not usable for extraction until InitForm
    ''' supplies the map and clip settings.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        '此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Loads the map's layers and the clip area. A Nothing clip collection means the user types
    ''' coordinates; otherwise the extent is the union of all clip geometries. Returns False after
    ''' showing a message if anything fails.
    ''' </summary>
    Public Function InitForm(ByVal pmap As IMap, ByVal pClipGeometryCollection As Collection, ByVal FeatureOIDCollection As Collection, ByVal MustBuffer As Boolean) As Boolean
        Try
            ' Set True first and set False only in the Catch. A caller therefore sees False
            ' exactly when something threw after the message was shown.
            InitForm = True
            '显示数据源中所有的栅格图层和矢量要素图层
            m_pMap = pmap
            ' The map's reference is captured before the clip envelopes are projected, because the
            ' projection below needs it.
            m_pSpatialReference = m_pMap.SpatialReference
            m_ClipgeometryCollection = pClipGeometryCollection
            m_FeatureOIDCollection = FeatureOIDCollection
            m_MustBuffer = MustBuffer

            ' Holds off the coordinate and buffer TextChanged handlers while the boxes are filled
            ' below.
            m_bInit = True
            Dim i As Long
            ' Map layers are walked top to bottom, so the source list follows the map's layer
            ' order.
            For i = 0 To m_pMap.LayerCount - 1 Step 1
                '栅格编目不能输出
                Dim pLayer As ILayer = m_pMap.Layer(i)
                ' Only visible layers are offered, and raster catalog layers are left out because
                ' they cannot be exported.
                If pLayer.Visible And Not (TypeOf pLayer Is IGdbRasterCatalogLayer) Then
                    ' Only the layer name is stored. Later steps find the layer again by name, so
                    ' two layers with the same name cannot be told apart.
                    ListBox1.Items.Add(pLayer.Name)
                End If
            Next i

            '为了防止每个选择对象单独提取时，遗漏相关要素被裁剪掉，需创建一个包含所有选择集边界的矩形
            Dim pClipEnv As IEnvelope = Nothing
            ' The union covers every clip geometry. Envelopes (0,0,10,10) and (5,5,20,15) give an
            ' extent of (0,0,20,15), which then fills the read-only boxes.
            If pClipGeometryCollection IsNot Nothing Then
                pClipEnv = New EnvelopeClass
                ' The empty envelope is given the map reference so each projected envelope is
                ' merged in the same coordinate system.
                pClipEnv.SpatialReference = m_pSpatialReference
                Dim pG As IGeometry
                Dim pE As IEnvelope
                ' Each clip geometry's envelope is projected to the map reference before the
                ' union, so the shown extent is in map units.
                For i = 1 To pClipGeometryCollection.Count Step 1
                    pG = pClipGeometryCollection(i)
                    pE = pG.Envelope
                    pE.Project(m_pSpatialReference)
                    pClipEnv.Union(pE)
                Next
            End If

            ''用地图的空间参考初始化文本框
            WizardControl1.NextButtonEnabled = False '未选择图层时不能点击下一步按钮
            Label4.Text = m_pMap.SpatialReference.Name
            ' Only the unit label changes. Any map unit not listed here leaves Label16 with its
            ' designer text.
            Select Case m_pMap.MapUnits
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriCentimeters
                    Label16.Text = "单位：厘米"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriDecimalDegrees
                    Label16.Text = "单位：度"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriDecimeters
                    Label16.Text = "单位：分米"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriFeet
                    Label16.Text = "单位：英尺"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriInches
                    Label16.Text = "单位：英寸"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriKilometers
                    Label16.Text = "单位：公里"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriMeters
                    Label16.Text = "单位：米"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriMiles
                    Label16.Text = "单位：英里"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriUnknownUnits
                    Label16.Text = "单位：未知单位"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriMillimeters
                    Label16.Text = "单位：未知单位"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriPoints
                    Label16.Text = "单位：点"
            End Select

            '读取全数据源地域，未考虑 多个
            If pClipEnv Is Nothing Then
                ' These zeros are what the Next check on the layer step reads as an untouched
                ' typed extent. That check keeps Next disabled until real numbers are entered.
                txtXMin.Text = "0"
                txtYMin.Text = "0"
                txtXMax.Text = "0"
                txtYMax.Text = "0"
                ' With no clip geometry the four boxes are editable, and their TextChanged
                ' handlers validate each edit once m_bInit is cleared.
                txtXMin.Enabled = True
                txtYMin.Enabled = True
                txtXMax.Enabled = True
                txtYMax.Enabled = True
                Label5.Enabled = True
                Label7.Enabled = True
                Label6.Enabled = True
                Label8.Enabled = True
                txtXMin.ReadOnly = False
                txtYMin.ReadOnly = False
                txtXMax.ReadOnly = False
                txtYMax.ReadOnly = False
            Else
                ' Each Double is converted to text implicitly, so the boxes show the envelope in
                ' the current number format. Assigning them raises TextChanged, but m_bInit is
                ' still True, so the handlers return at once.
                txtXMin.Text = pClipEnv.XMin
                txtYMin.Text = pClipEnv.YMin
                txtXMax.Text = pClipEnv.XMax
                txtYMax.Text = pClipEnv.YMax
                ' The extent comes from the clip geometries, so the boxes are read-only and
                ' disabled to keep the shown extent from being edited.
                txtXMin.Enabled = False
                txtYMin.Enabled = False
                txtXMax.Enabled = False
                txtYMax.Enabled = False
                Label5.Enabled = False
                Label7.Enabled = False
                Label6.Enabled = False
                Label8.Enabled = False
                txtXMin.ReadOnly = True
                txtYMin.ReadOnly = True
                txtXMax.ReadOnly = True
                txtYMax.ReadOnly = True
            End If

            ' Cleared only after every box is set, so the handlers never judged a half-filled
            ' extent.
            m_bInit = False
            chbFeatureUnion.Visible = False '隐藏裁切对象合并选项
            ' Checked while hidden, so several clip objects always merge into one output unless
            ' this is changed here.
            chbFeatureUnion.Checked = True
        Catch ex As Exception
            InitForm = False
            MsgBox("在创建窗口对象的过程中出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
    End Function

    '单击时设置“一个加入”按钮
    Private Sub ListBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.Click
        If ListBox1.SelectedIndices.Count > 0 Then
            cmdOneIn1.Enabled = True
        Else
            cmdOneIn1.Enabled = True
        End If
    End Sub

    '单击时设置“一个出去”按钮
    Private Sub ListBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.Click
        If ListBox2.SelectedIndices.Count > 0 Then
            cmdOneOut1.Enabled = True
        Else
            cmdOneOut1.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Double-click moves just the item under the selection.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        ' SelectedIndex is -1 when the double-click lands on empty space below the items, and
        ' nothing moves then.
        If ListBox1.SelectedIndex < 0 Then Return
        If ListBox1.SelectedIndices.Count < 1 Then Return
        ' Only the item at SelectedIndex moves. In a multiple selection that is the lowest
        ' selected index, and the other selected items stay where they are.
        ListBox2.Items.Add(ListBox1.Items(ListBox1.SelectedIndex))
        ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
        If ListBox1.Items.Count <> 0 Then
            cmdAllIn1.Enabled = True
        Else
            cmdAllIn1.Enabled = False
        End If
        ' Move-one is disabled after a double-click move, in the same way as after the button
        ' click.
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
    ''' Double-clicking an output layer opens a query page. Its where clause is kept per layer name
    ''' and later filters that layer's extraction.
    ''' </summary>
    Private Sub ListBox2_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.DoubleClick
        Try
            ' A double-click without a selected output layer does nothing and shows no message.
            If ListBox2.SelectedIndex < 0 Then Return

            '定义这一个按钮具体要实现的事情
            Dim bIsNewQueryDef As Boolean = False
            Dim pLayerQueryDef As clsFeatureClassQueryDef
            ' The lookup key is the list text, which is the layer display name that the writers
            ' later use for their own lookup.
            pLayerQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, ListBox2.SelectedItem)
            ' A new definition is stored only if the sheet is confirmed. An existing one is
            ' updated in place, so each layer name has at most one.
            If pLayerQueryDef Is Nothing Then
                pLayerQueryDef = New clsFeatureClassQueryDef
                pLayerQueryDef.m_LayerName = ListBox2.SelectedItem
                bIsNewQueryDef = True
            End If
            Dim pFeatureClass As IFeatureClass
            pFeatureClass = GetFeatureClassByLayerName(m_pMap, ListBox2.SelectedItem)
            ' Raster layers, and names not found as feature layers, stop here.
            If pFeatureClass Is Nothing Then
                MsgBox("没有找到该选择条目的要素类。", MsgBoxStyle.Critical, "错误")
                Return
            End If

            Dim pComPropSheet As IComPropertySheet
            Dim pSet As ISet
            Dim pQueryProp As IQueryPropertyPage
            Dim ppage As ESRI.ArcGIS.Framework.IComPropertyPage

            ' A property sheet with one query page is built for each double-click. The feature
            ' class is both the page's table and the single member of the set being edited.
            pComPropSheet = New ComPropertySheet
            pSet = New SetClass
            pComPropSheet.Title = "定义查询条件"
            pComPropSheet.HideHelpButton = True
            pComPropSheet.HideApplyButton = True
            pSet.Add(pFeatureClass)
            pComPropSheet.AddCategoryID(New UID)
            pQueryProp = New QueryPropertyPage
            pQueryProp.Table = pFeatureClass
            ppage = pQueryProp
            ppage.Title = "定义过滤条件"
            pComPropSheet.AddPage(ppage)
            ' EditProperties returns True on OK. On cancel an existing definition keeps its old
            ' clause and a new one is discarded.
            If pComPropSheet.EditProperties(pSet, 0) Then
                ' The clause is read from the page's filter after OK. The clause stored on the
                ' definition is replaced, not combined with the earlier one.
                pLayerQueryDef.m_WhereClause = pQueryProp.QueryFilter.WhereClause
                If bIsNewQueryDef Then
                    m_pLayerQueryDefs.Add(pLayerQueryDef)
                End If
            End If
        Catch ex As Exception
            ' Errors from the property sheet are reported with a message, and the stored query
            ' definitions are left as they were.
            MsgBox("定义查询条件时出现错误没有找到该选择条目的要素类。" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the feature and raster collections from the output list each time the layer step is
    ''' left, so earlier picks do not linger. Layers are matched by name, and the first map layer
    ''' with that name wins.
    ''' </summary>
    Private Function GetSelectedLayer() As Boolean
        Dim i As Object
        Dim j As Integer, k As Integer
        Dim pLayer As ILayer
        Dim pRasterLayer As IRasterLayer
        Dim pRasterBand As IRasterBand
        Dim pRasterBands As IRasterBandCollection
        '清空RasterLayers和FeatureLayers集合中的数据
        For i = 1 To m_pRasterLayerCollection.Count Step 1
            m_pRasterLayerCollection.Remove(1)
        Next
        For i = 1 To m_pFeatureLayerCollection.Count Step 1
            m_pFeatureLayerCollection.Remove(1)
        Next
        ' Both flags are cleared before the rebuild. A layer moved back out of the output list
        ' then no longer causes a step to be shown.
        m_bHasRaster = False
        m_bHasFeatureLayer = False
        '将所选择的栅格图层添加到集合中
        For j = 0 To (ListBox2.Items.Count - 1) Step 1
            ' Each output name is searched through the map's layers, and Exit For stops at the
            ' first match, so a later layer with the same name is never used.
            For k = 0 To (m_pMap.LayerCount - 1) Step 1
                pLayer = m_pMap.Layer(k)
                If pLayer.Name = ListBox2.Items(j) Then
                    ' Feature layers are tested before raster layers. A matched layer of neither
                    ' type is added to neither collection and sets no flag, but it still ends the
                    ' search for that name.
                    If TypeOf pLayer Is IFeatureLayer Then
                        m_bHasFeatureLayer = True
                        m_pFeatureLayerCollection.Add(pLayer)
                    ElseIf TypeOf pLayer Is IRasterLayer Then
                        m_bHasRaster = True
                        pRasterLayer = pLayer
                        pRasterBands = pRasterLayer.Raster
                        pRasterBand = pRasterBands.Item(0)
                        mdlRasterPickup.GetDefaultRasterProps(pRasterLayer)
                        m_pRasterLayerCollection.Add(pLayer)
                    End If
                    Exit For
                End If
            Next k
        Next
        ' Cell size and format are suggested from the first chosen raster only.
        If m_bHasRaster Then
            Dim pRasProps As IRasterProps
            Dim Xstep As Double, YStep As Double
            ' Collection indices start at 1, so Item(1) is the first raster in output-list order.
            pLayer = m_pRasterLayerCollection.Item(1)
            pRasterLayer = pLayer
            pRasterBands = pRasterLayer.Raster
            pRasterBand = pRasterBands.Item(0)
            pRasProps = pRasterBand
            ' The properties from GetDefaultRasterProps replace the band's own properties before
            ' the cell size is computed.
            pRasProps = GetDefaultRasterProps(pRasterLayer)
            ' IsEqual decides whether the raster's own extent can be divided directly or whether
            ' it first has to be given the map reference.
            If IsEqual(pRasProps.SpatialReference, m_pSpatialReference) Then
                ' Cell size is extent span divided by pixel count. For example, XMin 0 and XMax
                ' 1000 over Width 400 gives 2.5.
                Xstep = (pRasProps.Extent.XMax - pRasProps.Extent.XMin) / pRasProps.Width
                YStep = (pRasProps.Extent.YMax - pRasProps.Extent.YMin) / pRasProps.Height
            Else
                ' When the raster's reference differs from the map's, it is given the map's
                ' reference so the extent, and the cell size from it, are in map units.
                pRasProps = pRasterLayer.Raster
                pRasProps.SpatialReference = m_pSpatialReference
                Xstep = (pRasProps.Extent.XMax - pRasProps.Extent.XMin) / pRasProps.Width
                YStep = (pRasProps.Extent.YMax - pRasProps.Extent.YMin) / pRasProps.Height
            End If
            ' The suggested resolution is the mean of the X and Y cell sizes. A 1000-unit extent
            ' over 400 columns gives 2.5, a 500-unit extent over 250 rows gives 2, and the box
            ' shows 2.25.
            txtXStep.Text = Format((Xstep + YStep) / 2, "#######0.0#########")
            ComboBox1.SelectedIndex = 1
            ' Unsigned pixel types default to TIFF (index 0). Signed, float and all other types
            ' default to GRID (index 1).
            Select Case m_pPixelType
                Case 0 '1bit
                    ComboBox1.SelectedIndex = 0
                Case 3 ' 8bit unsigned
                    ComboBox1.SelectedIndex = 0
                Case 6 '16bit unsigned
                    ComboBox1.SelectedIndex = 0
                Case 8 'signed 8bit
                    ComboBox1.SelectedIndex = 1
                Case 9 'singed 16bit
                    ComboBox1.SelectedIndex = 1
                Case 10 'signed 32bit
                    ComboBox1.SelectedIndex = 1
                Case Else ' float,doubles
                    ComboBox1.SelectedIndex = 1
            End Select
        End If

        Return True
    End Function
    ''' <summary>
    ''' Label9's prompt follows the checked format. The Click handlers further down set the same
    ''' text together with the update and DXF options.
    ''' </summary>
    Private Sub optSHP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSHP.CheckedChanged
        If optSHP.Checked Then
            Label9.Text = "输入要输出文件的路径名称："
        End If
    End Sub

    Private Sub optMDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMDB.CheckedChanged
        If optMDB.Checked Then
            Label9.Text = "输入要输出文件名称："
        End If
    End Sub

    Private Sub optFileGDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileGDB.CheckedChanged
        If optFileGDB.Checked Then
            Label9.Text = "输入要输出文件型空间数据库名称："
        End If
    End Sub
    ''' <summary>
    ''' Runs the whole extraction on the UI thread. The Refresh calls are what repaint the labels
    ''' and bars while it works.
    ''' </summary>
    Private Sub pickupData() '处理数据
        Dim t1, t2 As Date, sd As Object
        ' Start time for the duration shown at the end. It covers clip building and every pass,
        ' but not the log dialog.
        t1 = Now
        Try
            '主处理函数
            Dim i As Long, j As Long
            ' optOut chooses the direct-DXF branch in PickupByOneClipGeometry; otherwise DXF goes
            ' through a scratch database and conversion.
            If optOut.Checked = True Then
                bolExpDXF = True
            Else
                bolExpDXF = False
            End If
            Dim pNewEnvelope As IEnvelope
            Dim pClipPolygon As IPolygon = Nothing, pClipPolygon0 As IPolygon
            Dim bIsBuffer As Boolean
            ' bIsBuffer mirrors the checkbox. The branches below read chkScale directly instead.
            If chkScale.Checked = True Then
                bIsBuffer = True
            Else
                bIsBuffer = False
            End If
            If chkScale.Checked = True Then
                ' A checked buffer with empty or non-numeric text stops the run with a message
                ' before any clip shape is built or any file written.
                If txtScale.Text = "" Or Not (IsNumeric(txtScale.Text)) Then
                    MsgBox("输入外扩范围错误，请重新输入！", MsgBoxStyle.Information, "提示！")
                    Exit Sub
                End If
            End If

            If OptionUpdate.Checked = True Then
                '目前尚未实现
            End If
            ' Receives the output path for each pass. In the per-object loop it is rebuilt from
            ' TextBox1 and the OID for every clip object.
            Dim pDatasetPathName As String = ""
            Dim bFirstFeatureClass As Boolean = True

            ' No clip geometries means the extent was typed on the extent step, so one rectangle
            ' built from the four boxes is the clip area.
            If m_ClipgeometryCollection Is Nothing Then '如果是输出外次地域，则创建1个多边形输出

                '创建一个PolygonClass
                pNewEnvelope = New EnvelopeClass
                pNewEnvelope.SpatialReference = m_pSpatialReference
                If chkScale.Checked = True Then
                    ' The envelope is widened by the buffer distance on every side. With XMin=100,
                    ' XMax=200 and 10 in txtScale it spans 90 to 210 in X.
                    pNewEnvelope.PutCoords(CDbl(txtXMin.Text) - CDbl(txtScale.Text), CDbl(txtYMin.Text) - CDbl(txtScale.Text), CDbl(txtXMax.Text) + CDbl(txtScale.Text), CDbl(txtYMax.Text) + CDbl(txtScale.Text))
                Else
                    pNewEnvelope.PutCoords(CDbl(txtXMin.Text), CDbl(txtYMin.Text), CDbl(txtXMax.Text), CDbl(txtYMax.Text))
                End If

                ' The envelope is turned into a polygon so it can be buffered and passed on as the
                ' clip shape.
                pClipPolygon = GetPolygon(pNewEnvelope)
                pClipPolygon.SpatialReference = m_pSpatialReference
                ' The envelope was already widened by the same distance above, and buffering it
                ' again adds that distance once more. XMin 100 and XMax 200 with buffer 10 end at
                ' 80 to 220, with rounded corners.
                If chkScale.Checked = True Then '令输出对象为用户输入的buffer后的
                    If txtScale.Text <> "" And IsNumeric(txtScale.Text) Then
                        pClipPolygon0 = New PolygonClass
                        pClipPolygon0 = CType(pClipPolygon, ITopologicalOperator).Buffer(CDbl(txtScale.Text))
                        pClipPolygon = pClipPolygon0
                    Else
                        Dim ii As String
                        ii = MsgBox("输入外扩范围错误，要取消外扩输出请点击确定；要重新输入，请点击取消！", MsgBoxStyle.Information, "错误！")

                        If CDbl(ii) = MsgBoxResult.Cancel Then
                            Exit Sub
                        End If
                    End If
                End If
                ProgressBar1.Value = 0
                ProgressBar1.Step = 1
                ProgressBar1.Minimum = 0
                ' One progress step per chosen feature layer plus one per raster layer. The DXF
                ' branches add one more step for the conversion.
                ProgressBar1.Maximum = m_pFeatureLayerCollection.Count + m_pRasterLayerCollection.Count
                pDatasetPathName = TextBox1.Text
                ' An empty third argument means no OID suffix is added to raster output names for
                ' this single pass.
                PickupByOneClipGeometry(pClipPolygon, pDatasetPathName, "")
            Else
                ' One clip object produces one output at the path chosen on the vector step, with
                ' no OID in any name.
                If m_ClipgeometryCollection.Count = 1 Then
                    Dim pGeometry As IGeometry
                    pGeometry = m_ClipgeometryCollection.Item(1)
                    If chkScale.Checked = True Then
                        If txtScale.Text <> "" And IsNumeric(txtScale.Text) Then
                            pClipPolygon0 = New PolygonClass
                            ' A zero-width buffer around a point or line has no area to clip by.
                            ' The run stops here, and no log is offered and the form stays open.
                            If CDbl(txtScale.Text) = 0 And (pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Or pGeometry.GeometryType = esriGeometryType.esriGeometryLine Or pGeometry.GeometryType = esriGeometryType.esriGeometryMultipoint Or pGeometry.GeometryType = esriGeometryType.esriGeometryPoint) Then
                                Exit Sub
                            End If
                            ' The buffer distance is in the units of the geometry's spatial
                            ' reference. A positive value gives a polygon even for a point or
                            ' line.
                            pClipPolygon0 = CType(pGeometry, ITopologicalOperator).Buffer(CDbl(txtScale.Text))
                            pClipPolygon = pClipPolygon0
                        Else

                            Dim ii As String
                            ii = MsgBox("输入外扩范围错误，要取消外扩输出请点击确定；要重新输入，请点击取消！", MsgBoxStyle.Information, "错误！")
                            If CDbl(ii) = MsgBoxResult.Cancel Then
                                Exit Sub
                            End If
                        End If
                    Else
                        ' Without a buffer the geometry goes in as is. Assigning it to the
                        ' IPolygon variable casts it, and a point or line raises an error that the
                        ' outer Catch reports.
                        pClipPolygon = pGeometry
                    End If
                    ProgressBar1.Value = 0
                    ProgressBar1.Step = 1
                    ProgressBar1.Minimum = 0
                    ProgressBar1.Maximum = m_pFeatureLayerCollection.Count + m_pRasterLayerCollection.Count
                    pDatasetPathName = TextBox1.Text
                    ' Progress was sized above for one pass, so each chosen layer advances the
                    ' main bar by one step.
                    PickupByOneClipGeometry(pClipPolygon, pDatasetPathName, "")
                Else
                    With lbMainMessage
                        ' Refresh paints the label immediately, because the union below runs on
                        ' the UI thread without returning to the message loop.
                        .Text = "总的进度：    正在进行裁切对象的合并..."
                        .Refresh()
                    End With
                    ' chbFeatureUnion is hidden and set to True in InitForm. So with several clip
                    ' objects this union path is the one taken, and everything goes to a single
                    ' output.
                    If chbFeatureUnion.Checked = True Then
                        For i = 1 To m_ClipgeometryCollection.Count Step 1
                            Dim pGeometry As IGeometry
                            pGeometry = m_ClipgeometryCollection.Item(i)
                            ' Points and lines with a zero buffer are left out of the union.
                            ' Polygons buffered by 0 keep their own outline.
                            If CDbl(txtScale.Text) = 0 And (pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Or pGeometry.GeometryType = esriGeometryType.esriGeometryLine Or pGeometry.GeometryType = esriGeometryType.esriGeometryMultipoint Or pGeometry.GeometryType = esriGeometryType.esriGeometryPoint) Then
                            Else
                                ' With distance 0 a polygon keeps its own outline. A positive
                                ' distance grows it on every side.
                                pClipPolygon0 = CType(pGeometry, ITopologicalOperator).Buffer(CDbl(txtScale.Text))
                                If Not (pClipPolygon Is Nothing) Then '不是第一个多边形
                                    ' Each buffered shape is merged into the running result. Two
                                    ' overlapping squares become one outline, and shapes that do
                                    ' not touch become one multipart polygon.
                                    pClipPolygon = CType(pClipPolygon, ITopologicalOperator).Union(pClipPolygon0)
                                Else
                                    pClipPolygon = pClipPolygon0
                                End If
                            End If
                        Next
                        ProgressBar1.Value = 0
                        ProgressBar1.Step = 1
                        ProgressBar1.Minimum = 0
                        ProgressBar1.Maximum = m_pFeatureLayerCollection.Count + m_pRasterLayerCollection.Count
                        With lbMainMessage
                            .Text = "总的进度：    开始进行数据的裁切..."
                            .Refresh()
                        End With
                        pDatasetPathName = Trim(TextBox1.Text)
                        ' All clip objects share this single merged polygon. Every layer is
                        ' extracted once, into the one path from TextBox1.
                        PickupByOneClipGeometry(pClipPolygon, pDatasetPathName, "")
                    Else
                        ProgressBar1.Value = 0
                        ProgressBar1.Step = 1
                        ProgressBar1.Minimum = 0
                        ' Every clip object runs every feature and raster layer, so the steps
                        ' are multiplied by the object count.
                        ProgressBar1.Maximum = (m_pFeatureLayerCollection.Count + m_pRasterLayerCollection.Count) * m_ClipgeometryCollection.Count
                        ' Each clip object gets its own output, named by its OID inside the folder
                        ' chosen on the vector step. Shapefiles get a sub-folder and the databases
                        ' or DXF get a file.
                        For i = 1 To m_ClipgeometryCollection.Count Step 1
                            With lbMainMessage
                                ' The OID is read at the same index as the geometry. This is why
                                ' the two collections passed to InitForm must stay parallel.
                                .Text = "总的进度：    正在进行对象ID为 " & m_FeatureOIDCollection.Item(i) & " 数据提取..."
                                .Refresh()
                            End With
                            Dim pGeometry As IGeometry
                            ' The test compares text, so only an empty box or exactly "0" counts
                            ' as no buffer here.
                            pGeometry = m_ClipgeometryCollection.Item(i)
                            '对于不外扩的点和线不进行提取，直接进行下一个
                            If (txtScale.Text = "0" Or txtScale.Text = "") And (pGeometry.GeometryType = esriGeometryType.esriGeometryMultipoint Or pGeometry.GeometryType = esriGeometryType.esriGeometryMultipoint _
                                Or pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline) Then Continue For
                            ' A geometry that cannot be buffered is skipped without a message, and
                            ' the remaining objects still run.
                            Try
                                ' An empty buffer box makes CDbl throw inside this Try, so that
                                ' object is skipped in the same way as a geometry that cannot be
                                ' buffered.
                                pClipPolygon = CType(pGeometry, ITopologicalOperator).Buffer(CDbl(txtScale.Text))
                            Catch ex As Exception
                                Continue For
                            End Try
                            '如果是输出类目为SHP时的处理
                            If optSHP.Checked Then
                                ' With output folder "out" and OID 12, shapefiles go into
                                ' "out\12", and the databases go to "out\12.mdb" or "out\12.gdb".
                                pDatasetPathName = TextBox1.Text & "\" & m_FeatureOIDCollection.Item(i)
                            ElseIf optMDB.Checked Then
                                pDatasetPathName = TextBox1.Text & "\" & m_FeatureOIDCollection.Item(i) & ".mdb"
                            ElseIf optFileGDB.Checked Then
                                pDatasetPathName = TextBox1.Text & "\" & m_FeatureOIDCollection.Item(i) & ".gdb"
                            ElseIf optFileDXF.Checked Then
                                pDatasetPathName = TextBox1.Text & "\" & m_FeatureOIDCollection.Item(i) & ".dxf"
                            End If
                            ' The OID is also passed as the raster name suffix, so each object's
                            ' rasters are kept apart in the shared image folder.
                            PickupByOneClipGeometry(pClipPolygon, pDatasetPathName, m_FeatureOIDCollection.Item(i))
                        Next

                    End If
                End If
            End If

            t2 = Now

            ' Whole seconds between the start and end of the extraction.
            sd = DateDiff(DateInterval.Second, t1, t2)
            ' The message appears once every clip pass has finished, and closing it leads straight
            ' to the log save dialog.
            MsgBox("数据转换完成。共花费时间：" & sd & " 秒。    请按确定保存转换日志", MsgBoxStyle.Information, "信息")
            Try
                SaveFileDialog1.Title = "请输入要输出的日志文件名"
                SaveFileDialog1.Filter = "文本文件(*.txt)|*.txt"
                SaveFileDialog1.FileName = ""
                ' Cancelling the save dialog skips writing the log. The form still closes with OK
                ' below.
                If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Dim w As System.IO.StreamWriter
                    ' False means an existing log file is overwritten, not appended to. Each
                    ' lstReport entry becomes one line.
                    w = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)

                    For j = 0 To lstReport.Items.Count - 1

                        w.WriteLine(lstReport.Items(j))

                    Next
                    ' Closing the writer flushes the buffered lines to the log file.
                    w.Close()
                End If
            Catch ex As Exception
                MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
            End Try

            ' Reached after the log step whether or not a log was saved.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' Any error keeps the form open with its settings, so the run can be repeated.
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
            ' Leaves without setting DialogResult, so the caller's dialog does not end with OK.
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Runs one clip polygon through every chosen layer. Feature layers go to the writer for the
    ''' checked format, then every raster layer is clipped. Any exception ends the whole pass and
    ''' returns False.
    ''' </summary>
    Private Function PickupByOneClipGeometry(ByVal pClipPolygon As IPolygon, ByVal sDatasetPathName As String, ByVal ss As String) As Boolean '文件型路径
        '按提供的单一裁剪面进行数据的提取
        Dim bResult As Boolean
        ' Holds each writer's return value. Each failure sets bResult to False, and the loop still
        ' moves on to the next layer.
        Dim bIsOK As Boolean
        Try
            Dim pEnv As IEnvelope
            ' The envelope of the clip polygon is used only for the extent text in the success
            ' messages.
            pEnv = pClipPolygon.Envelope
            ' Vector output depends on feature layers being chosen. The raster loop further down
            ' runs in either case and does nothing when no rasters are chosen.
            If m_bHasFeatureLayer Then
                '较提取SHP文件要素类

                If optSHP.Checked = True Then
                    Dim pFeatureLayer As IFeatureLayer
                    Dim pLayerName As String = "", nLayerExtLocation As Long
                    Dim L As Long
                    Dim lngRecords As Long
                    For L = 1 To m_pFeatureLayerCollection.Count() Step 1
                        pFeatureLayer = m_pFeatureLayerCollection.Item(L)
                        ' In the shapefile branch the main bar advances before each layer's
                        ' extraction. The MDB and FileGDB branches advance it after each layer.
                        ProgressBar1.Value = ProgressBar1.Value + 1
                        lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()
                        Dim sWhereCaulase As String
                        Dim pLayerQueryDef As clsFeatureClassQueryDef
                        ' The where clause is looked up by display name, which is the same text
                        ' the query was stored under in ListBox2_DoubleClick.
                        pLayerQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                        If pLayerQueryDef Is Nothing Then
                            sWhereCaulase = ""
                        Else
                            sWhereCaulase = pLayerQueryDef.m_WhereClause
                        End If
                        Dim pDataset As IDataset
                        pDataset = pFeatureLayer
                        pLayerName = pDataset.BrowseName
                        ' The output layer name is the BrowseName text after its first dot, so
                        ' "SDE.Roads" becomes "Roads". With no dot, InStr gives 0 and Mid from 1
                        ' keeps the whole name.
                        nLayerExtLocation = InStr(1, pLayerName, ".")
                        pLayerName = Mid(pLayerName, nLayerExtLocation + 1)
                        '将图幅内的数据图层转换为指定的格式
                        Dim pPickupSHP As New clsPickupSHP
                        ' The report list, layer label and second progress bar are passed to the
                        ' writer, so per-layer progress and messages come from inside the writer.
                        bIsOK = pPickupSHP.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, pLayerName, pClipPolygon, sWhereCaulase, m_pSpatialReference, OptionUpdate.Checked, lstReport, lbLayerMessage, ProgressBar2, lngRecords)

                        If Not bIsOK Then
                            bResult = False
                        Else
                            Dim fi As System.IO.DirectoryInfo
                            Dim fis() As System.IO.FileInfo
                            Dim fis1 As System.IO.FileInfo
                            Dim nSize As Long
                            Dim sMessage As String
                            ' A shapefile is several files sharing the layer name, so their sizes
                            ' are summed. Dividing by 1000 gives kilobytes.
                            fi = New System.IO.DirectoryInfo(sDatasetPathName)
                            ' GetFiles lists only files directly inside the output folder, where
                            ' the shapefile parts are written.
                            fis = fi.GetFiles()
                            For Each fis1 In fis
                                If System.IO.Path.GetFileNameWithoutExtension(fis1.Name) = pLayerName Then
                                    nSize = nSize + fis1.Length
                                End If
                            Next
                            ' Assigning the Double quotient to a Long rounds half to even, so 1500
                            ' bytes become 2 and 2500 bytes also become 2.
                            nSize = nSize / 1000
                            ' The extent values are formatted with at most four decimal places.
                            sMessage = "按自定义绘图裁切到Shp成功。图层名：" & pLayerName & "范围: XMin =" & Format(pEnv.XMin, "########.####") & ",YMin =" & Format(pEnv.YMin, "########.####") & ",XMax =" & Format(pEnv.XMax, "########.####") & ",YMax = " & Format(pEnv.YMax, "########.####")
                        End If
                    Next
                ElseIf optMDB.Checked Then
                    '输出到个人空间数据库
                    Dim pFeatureLayer As IFeatureLayer
                    Dim pLayerName As String, nLayerExtLocation As Long
                    Dim L As Long
                    Dim lngTotalRecords As Long = 0
                    Dim lngRecords As Long
                    Dim fi As System.IO.FileInfo
                    Dim nSize As Long
                    Dim sMessage As String
                    ' One writer serves every layer, and all layers go into the same database
                    ' file.
                    Dim pPickupMDB As New clsPickupMDB
                    For L = 1 To m_pFeatureLayerCollection.Count() Step 1
                        pFeatureLayer = m_pFeatureLayerCollection.Item(L)
                        lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()
                        Dim sWhereCaulase As String
                        Dim pLayerQueryDef As clsFeatureClassQueryDef
                        pLayerQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                        If pLayerQueryDef Is Nothing Then
                            sWhereCaulase = ""
                        Else
                            sWhereCaulase = pLayerQueryDef.m_WhereClause
                        End If
                        Dim pDataset As IDataset
                        pDataset = pFeatureLayer
                        pLayerName = pDataset.BrowseName
                        nLayerExtLocation = InStr(1, pLayerName, ".")
                        pLayerName = Mid(pLayerName, nLayerExtLocation + 1)
                        ' Each call passes the same database path, so every layer's output class
                        ' is created in one file.
                        bIsOK = pPickupMDB.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, pLayerName, pClipPolygon, sWhereCaulase, m_pSpatialReference, OptionUpdate.Checked, lstReport, lbLayerMessage, ProgressBar2, lngRecords)
                        If Not bIsOK Then
                            bResult = False
                        End If
                        ' Each layer's record count is added to the running total for this pass.
                        lngTotalRecords = lngTotalRecords + lngRecords
                        pFeatureLayer = Nothing
                        ProgressBar1.Value = ProgressBar1.Value + 1
                    Next

                    pPickupMDB = Nothing

                    fi = New System.IO.FileInfo(sDatasetPathName)
                    ' FileInfo.Length throws if the database file does not exist. The outer Catch
                    ' then writes an interruption line to the report.
                    nSize = fi.Length
                    nSize = nSize / 1000
                    ' After the For loop L is one past the last index, so L - 1 is the number of
                    ' layers processed.
                    sMessage = "按自定义绘图裁切数据到MDB文件成功。提取图层数：" & (L - 1) & "。"
                ElseIf optFileGDB.Checked Then
                    '输出目录文件型个人空间数据库
                    Dim pFeatureLayer As IFeatureLayer
                    Dim pLayerName As String, nLayerExtLocation As Long
                    Dim L As Long
                    Dim lngTotalRecords As Long = 0
                    Dim lngRecords As Long
                    Dim fi As System.IO.DirectoryInfo
                    Dim fis() As System.IO.FileInfo
                    Dim fis1 As System.IO.FileInfo
                    Dim nSize As Long
                    Dim sMessage As String

                    ' Same per-layer pattern as the MDB branch, but with a new FileGDB writer
                    ' created for each layer.
                    For L = 1 To m_pFeatureLayerCollection.Count() Step 1
                        pFeatureLayer = m_pFeatureLayerCollection.Item(L)
                        lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()
                        Dim sWhereCaulase As String
                        Dim pLayerQueryDef As clsFeatureClassQueryDef
                        pLayerQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                        If pLayerQueryDef Is Nothing Then
                            sWhereCaulase = ""
                        Else
                            sWhereCaulase = pLayerQueryDef.m_WhereClause
                        End If
                        Dim pDataset As IDataset
                        pDataset = pFeatureLayer
                        pLayerName = pDataset.BrowseName
                        nLayerExtLocation = InStr(1, pLayerName, ".")
                        pLayerName = Mid(pLayerName, nLayerExtLocation + 1)
                        '将图幅内的数据图层转换为指定的格式
                        Dim pPickupFGDB As New clsPickupFGDB
                        bIsOK = pPickupFGDB.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, pLayerName, pClipPolygon, sWhereCaulase, m_pSpatialReference, OptionUpdate.Checked, lstReport, lbLayerMessage, ProgressBar2, lngRecords)
                        If Not bIsOK Then
                            bResult = False
                        End If
                        lngTotalRecords = lngTotalRecords + lngRecords
                        ProgressBar1.Value = ProgressBar1.Value + 1
                    Next

                    ' The size counts only files directly inside the .gdb folder.
                    fi = New System.IO.DirectoryInfo(sDatasetPathName)
                    fis = fi.GetFiles()
                    For Each fis1 In fis
                        nSize = nSize + fis1.Length
                    Next
                    nSize = nSize / 1000
                    sMessage = "按自定义绘图裁切数据到FileGDB文件成功。提取图层数：" & (L - 1) & "。"
                ElseIf optFileDXF.Checked Then
                    'AR 20090512 DXF
                    '将内容输出为DXF
                    If Not bolExpDXF Then
                        '将内容输出为分层数据库
                        Dim pWSF As IScratchWorkspaceFactory
                        Dim pWorkspace As IWorkspace
                        Dim pstr As String
                        pWSF = New ScratchWorkspaceFactory
                        ' A new scratch workspace is created on each pass, so separate clip
                        ' objects do not share intermediate data.
                        pWorkspace = pWSF.CreateNewScratchWorkspace
                        pstr = pWorkspace.PathName
                        ' One extra progress step for the conversion.
                        Me.ProgressBar1.Maximum = Me.ProgressBar1.Maximum + 1
                        Dim pWriteDXF As New clsPickupDXF
                        pWriteDXF.m_pLayerQueryDefs = Me.m_pLayerQueryDefs
                        pWriteDXF.m_pMap = Me.m_pMap
                        pWriteDXF.m_pPolygon = pClipPolygon
                        ' Write2DXFEx gets the whole feature collection and both progress bars, so
                        ' it advances the main bar itself while writing the scratch data.
                        Call pWriteDXF.Write2DXFEx(m_pFeatureLayerCollection, pClipPolygon, m_pSpatialReference, pstr, lstReport, Me.lbLayerMessage, Me.lbMainMessage, ProgressBar1, ProgressBar2)

                        ' The scratch path becomes the converter's source and this pass's output
                        ' path becomes its target.
                        mpCDistConvert.StrMDB = pstr
                        mpCDistConvert.StrFile = sDatasetPathName
                        bIsOK = mpCDistConvert.ConvertMdb2Dwg(Me.lbMainMessage, Me.ProgressBar2)
                        ' The conversion ends the progress for this pass, whatever the steps
                        ' already counted.
                        Me.ProgressBar1.Value = Me.ProgressBar1.Maximum
                        If Not bIsOK Then
                            bResult = False
                        End If
                        pWSF = Nothing
                        pWorkspace = Nothing
                    Else
                        '将内容直接输出为DXF文件
                        Dim pWSF As IScratchWorkspaceFactory
                        Dim pStrDwgMDBWS, pStrExtendMDBWS As IWorkspace
                        pWSF = New ScratchWorkspaceFactory
                        pStrExtendMDBWS = pWSF.CreateNewScratchWorkspace
                        pStrDwgMDBWS = pWSF.CreateNewScratchWorkspace
                        Dim pstr As String '当前工作空间的路径
                        pstr = pStrDwgMDBWS.PathName
                        Dim pWriteDXF As New clsPickupDXF
                        pWriteDXF.m_pLayerQueryDefs = Me.m_pLayerQueryDefs
                        pWriteDXF.m_pMap = Me.m_pMap
                        pWriteDXF.m_pPolygon = pClipPolygon
                        pWriteDXF.m_pDXFTemplete = Me.m_pDXFTemplete
                        pWriteDXF.sScale = sScale
                        pWriteDXF.sCodeName = sCode
                        Me.ProgressBar1.Maximum = Me.ProgressBar1.Maximum + 1
                        ' writeDXF receives the scratch workspace, the template path from
                        ' FrmStrikeCondition and the output path for this pass. Its Boolean result
                        ' is the success flag.
                        bIsOK = writeDXF(pStrExtendMDBWS, sDXFpath, sDatasetPathName, lbMainMessage, ProgressBar1, lbLayerMessage, ProgressBar2)
                        ' The scratch workspace is released immediately instead of waiting for
                        ' garbage collection.
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(pStrExtendMDBWS)
                        pStrExtendMDBWS = Nothing
                        If Not bIsOK Then
                            bResult = False
                        End If

                    End If

                End If
            End If

            'RasterLayers处理
            Dim pRasterLayer As IRasterLayer
            Dim pRasterDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset
            Dim nLayerBoundary As Long, Pl As Long
            ' Rasters are clipped one after another with the same clip polygon, after all vector
            ' output for this pass is finished.
            For Pl = 1 To m_pRasterLayerCollection.Count Step 1
                pRasterLayer = m_pRasterLayerCollection.Item(Pl)
                ' The increment is wrapped because ProgressBar.Value throws
                ' ArgumentOutOfRangeException above Maximum. That can happen after a DXF branch
                ' has already set Value to Maximum.
                Try
                    ProgressBar1.Value = ProgressBar1.Value + 1
                Catch ex As Exception : End Try
                lbMainMessage.Text = "开始进行栅格图层数据的提取..."
                ProgressBar1.Refresh()
                lbMainMessage.Refresh()
                Dim sPixelType As String = ""
                Dim sName As String
                ' The display name loses its extension, then everything up to its first dot.
                ' "db.dem.tif" becomes "db.dem" and then "dem".
                sName = System.IO.Path.GetFileNameWithoutExtension(pRasterLayer.Name)
                nLayerBoundary = InStr(1, sName, ".")
                sName = Mid(sName, nLayerBoundary + 1)
                ' In the per-object run the object's OID is appended, so raster "dem" for OID 12
                ' becomes "dem_12". This keeps one run's outputs from overwriting another's in the
                ' shared image folder.
                If ss <> "" Then
                    sName = sName & "_" & ss
                End If
                ' GRID output has no extension because a GRID is stored as a folder. TIFF and IMG
                ' get .tif and .img.
                Select Case ComboBox1.SelectedIndex
                    Case 0 ' TIFF
                        sName = (txtImageFileName.Text & "\" & sName & ".tif")
                        sPixelType = "TIFF"
                    Case 1 ' GRID
                        sName = (txtImageFileName.Text & "\" & sName)
                        sPixelType = "GRID"
                    Case 2 'IMG
                        sName = (txtImageFileName.Text & "\" & sName & ".img")
                        sPixelType = "IMAGINE Image"
                End Select
                ' A non-numeric resolution throws here, and the pass returns False.
                pRasterDataset = ClipRaster(pRasterLayer, pClipPolygon, sName, sPixelType, _
                                          CDbl(txtXStep.Text), m_pSpatialReference, lstReport)
                ' A Nothing result from ClipRaster counts as a failed raster, and the loop moves
                ' on to the next raster layer.
                If Not pRasterDataset Is Nothing Then
                    Dim fi As System.IO.FileInfo
                    Dim fid As System.IO.DirectoryInfo
                    Dim fis1 As System.IO.FileInfo
                    Dim fis() As System.IO.FileInfo
                    Dim nSize As Long
                    Dim sMessage As String
                    If sPixelType = "TIFF" Or sPixelType = "IMAGINE Image" Then
                        fi = New System.IO.FileInfo(sName)
                        nSize = fi.Length
                    ElseIf sPixelType = "GRID" Then
                        fid = New System.IO.DirectoryInfo(txtImageFileName.Text)
                        fis = fid.GetFiles()

                        For Each fis1 In fis
                            If System.IO.Path.GetFileNameWithoutExtension(fis1.Name) = sName Then
                                nSize = nSize + fis1.Length
                            End If

                        Next
                    End If
                    ' Kilobytes are rounded half to even when assigned to the Long, as in the
                    ' vector branches.
                    nSize = nSize / 1000
                    sMessage = "按自定义绘图裁切数据到" & sPixelType & "图像成功。范围: XMin =" & Format(pEnv.XMin, "########.####") & ",YMin =" & Format(pEnv.YMin, "########.####") & ",XMax =" & Format(pEnv.XMax, "########.####") & ",YMax = " & Format(pEnv.YMax, "########.####")

                Else
                    bResult = False
                End If
            Next
        Catch ex As Exception
            ' The exception ends the pass, so layers after the failing one are not extracted for
            ' this clip shape. The report shows where the pass stopped.
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            PickupByOneClipGeometry = False
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the IPolygon overload. Calls whose argument is typed IGeometry, such as the
    ''' single-object branch of pickupData, bind to this one.
    ''' </summary>
    Private Function PickupByOneClipGeometry(ByVal pClipPolygon As IGeometry, ByVal sDatasetPathName As String, ByVal ss As String) As Boolean
        Dim bResult As Boolean
        Dim bIsOK As Boolean
        Try
            Dim pEnv As IEnvelope
            ' The envelope of the IGeometry feeds only the extent text in the success messages, as
            ' in the IPolygon overload.
            pEnv = pClipPolygon.Envelope
            If m_bHasFeatureLayer Then
                '较提取SHP文件要素类

                If optSHP.Checked = True Then
                    Dim pFeatureLayer As IFeatureLayer
                    ' pLayerName starts empty and is set from BrowseName on each loop pass before
                    ' it is used.
                    Dim pLayerName As String = "", nLayerExtLocation As Long
                    Dim L As Long
                    Dim lngRecords As Long
                    For L = 1 To m_pFeatureLayerCollection.Count() Step 1
                        pFeatureLayer = m_pFeatureLayerCollection.Item(L)
                        ' The main bar advances before each shapefile extraction, so a layer that
                        ' fails midway has already been counted.
                        ProgressBar1.Value = ProgressBar1.Value + 1
                        lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()
                        Dim sWhereCaulase As String
                        Dim pLayerQueryDef As clsFeatureClassQueryDef
                        pLayerQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                        If pLayerQueryDef Is Nothing Then
                            sWhereCaulase = ""
                        Else
                            sWhereCaulase = pLayerQueryDef.m_WhereClause
                        End If
                        Dim pDataset As IDataset
                        pDataset = pFeatureLayer
                        pLayerName = pDataset.BrowseName
                        ' The output name is the BrowseName text after its first dot, so
                        ' "SDE.Roads" becomes "Roads". With no dot the whole name is kept.
                        nLayerExtLocation = InStr(1, pLayerName, ".")
                        pLayerName = Mid(pLayerName, nLayerExtLocation + 1)
                        '将图幅内的数据图层转换为指定的格式
                        Dim pPickupSHP As New clsPickupSHP
                        ' The writer receives the IGeometry unchanged, and the same clip shape is
                        ' used for every layer in this pass.
                        bIsOK = pPickupSHP.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, pLayerName, pClipPolygon, sWhereCaulase, m_pSpatialReference, OptionUpdate.Checked, lstReport, lbLayerMessage, ProgressBar2, lngRecords)

                        If Not bIsOK Then
                            bResult = False
                        Else
                            Dim fi As System.IO.DirectoryInfo
                            Dim fis() As System.IO.FileInfo
                            Dim fis1 As System.IO.FileInfo
                            Dim nSize As Long
                            Dim sMessage As String
                            ' Only files whose base name equals the output layer name are summed.
                            ' For example, Roads.shp, Roads.dbf and Roads.shx add up to one size.
                            fi = New System.IO.DirectoryInfo(sDatasetPathName)
                            fis = fi.GetFiles()
                            For Each fis1 In fis
                                If System.IO.Path.GetFileNameWithoutExtension(fis1.Name) = pLayerName Then
                                    nSize = nSize + fis1.Length
                                End If
                            Next
                            nSize = nSize / 1000
                            sMessage = "按自定义绘图裁切到Shp成功。图层名：" & pLayerName & "范围: XMin =" & Format(pEnv.XMin, "########.####") & ",YMin =" & Format(pEnv.YMin, "########.####") & ",XMax =" & Format(pEnv.XMax, "########.####") & ",YMax = " & Format(pEnv.YMax, "########.####")
                        End If
                    Next
                ElseIf optMDB.Checked Then
                    '输出到个人空间数据库
                    Dim pFeatureLayer As IFeatureLayer
                    Dim pLayerName As String, nLayerExtLocation As Long
                    Dim L As Long
                    Dim lngTotalRecords As Long = 0
                    Dim lngRecords As Long
                    Dim fi As System.IO.FileInfo
                    Dim nSize As Long
                    Dim sMessage As String
                    ' One MDB writer is shared across the loop, and the reference is dropped after
                    ' the last layer.
                    Dim pPickupMDB As New clsPickupMDB
                    For L = 1 To m_pFeatureLayerCollection.Count() Step 1
                        pFeatureLayer = m_pFeatureLayerCollection.Item(L)
                        lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()
                        Dim sWhereCaulase As String
                        Dim pLayerQueryDef As clsFeatureClassQueryDef
                        pLayerQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                        If pLayerQueryDef Is Nothing Then
                            sWhereCaulase = ""
                        Else
                            sWhereCaulase = pLayerQueryDef.m_WhereClause
                        End If
                        Dim pDataset As IDataset
                        pDataset = pFeatureLayer
                        pLayerName = pDataset.BrowseName
                        nLayerExtLocation = InStr(1, pLayerName, ".")
                        pLayerName = Mid(pLayerName, nLayerExtLocation + 1)
                        bIsOK = pPickupMDB.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, pLayerName, pClipPolygon, sWhereCaulase, m_pSpatialReference, OptionUpdate.Checked, lstReport, lbLayerMessage, ProgressBar2, lngRecords)
                        If Not bIsOK Then
                            bResult = False
                        End If
                        lngTotalRecords = lngTotalRecords + lngRecords
                        pFeatureLayer = Nothing
                        ProgressBar1.Value = ProgressBar1.Value + 1
                    Next

                    pPickupMDB = Nothing

                    ' A database file that does not exist makes Length throw. The Catch below then
                    ' ends the pass with a report line.
                    fi = New System.IO.FileInfo(sDatasetPathName)
                    nSize = fi.Length
                    nSize = nSize / 1000
                    sMessage = "按自定义绘图裁切数据到MDB文件成功。提取图层数：" & (L - 1) & "。"
                ElseIf optFileGDB.Checked Then
                    '输出目录文件型个人空间数据库
                    Dim pFeatureLayer As IFeatureLayer
                    Dim pLayerName As String, nLayerExtLocation As Long
                    Dim L As Long
                    Dim lngTotalRecords As Long = 0
                    Dim lngRecords As Long
                    Dim fi As System.IO.DirectoryInfo
                    Dim fis() As System.IO.FileInfo
                    Dim fis1 As System.IO.FileInfo
                    Dim nSize As Long
                    Dim sMessage As String

                    ' Each layer gets a new FileGDB writer, and all of them write into the one
                    ' .gdb path given for this pass.
                    For L = 1 To m_pFeatureLayerCollection.Count() Step 1
                        pFeatureLayer = m_pFeatureLayerCollection.Item(L)
                        lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()
                        Dim sWhereCaulase As String
                        Dim pLayerQueryDef As clsFeatureClassQueryDef
                        pLayerQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                        If pLayerQueryDef Is Nothing Then
                            sWhereCaulase = ""
                        Else
                            sWhereCaulase = pLayerQueryDef.m_WhereClause
                        End If
                        Dim pDataset As IDataset
                        pDataset = pFeatureLayer
                        pLayerName = pDataset.BrowseName
                        nLayerExtLocation = InStr(1, pLayerName, ".")
                        pLayerName = Mid(pLayerName, nLayerExtLocation + 1)
                        '将图幅内的数据图层转换为指定的格式
                        Dim pPickupFGDB As New clsPickupFGDB
                        bIsOK = pPickupFGDB.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, pLayerName, pClipPolygon, sWhereCaulase, m_pSpatialReference, OptionUpdate.Checked, lstReport, lbLayerMessage, ProgressBar2, lngRecords)
                        If Not bIsOK Then
                            bResult = False
                        End If
                        lngTotalRecords = lngTotalRecords + lngRecords
                        ProgressBar1.Value = ProgressBar1.Value + 1
                    Next

                    fi = New System.IO.DirectoryInfo(sDatasetPathName)
                    fis = fi.GetFiles()
                    ' Every file directly in the .gdb folder is counted, whatever its name.
                    For Each fis1 In fis
                        nSize = nSize + fis1.Length
                    Next
                    nSize = nSize / 1000
                    sMessage = "按自定义绘图裁切数据到FileGDB文件成功。提取图层数：" & (L - 1) & "。"
                ElseIf optFileDXF.Checked Then
                    'AR 20090512 DXF
                    '将内容输出为DXF
                    If Not bolExpDXF Then
                        '将内容输出为分层数据库
                        Dim pWSF As IScratchWorkspaceFactory
                        Dim pWorkspace As IWorkspace
                        Dim pstr As String
                        pWSF = New ScratchWorkspaceFactory
                        pWorkspace = pWSF.CreateNewScratchWorkspace
                        pstr = pWorkspace.PathName
                        ' Each pass adds one step for the conversion, so a run with several
                        ' separate objects raises the maximum once per object.
                        Me.ProgressBar1.Maximum = Me.ProgressBar1.Maximum + 1
                        Dim pWriteDXF As New clsPickupDXF
                        pWriteDXF.m_pLayerQueryDefs = Me.m_pLayerQueryDefs
                        pWriteDXF.m_pMap = Me.m_pMap
                        pWriteDXF.m_pPolygon = pClipPolygon
                        Call pWriteDXF.Write2DXFEx(m_pFeatureLayerCollection, pClipPolygon, m_pSpatialReference, pstr, lstReport, Me.lbLayerMessage, Me.lbMainMessage, ProgressBar1, ProgressBar2)

                        mpCDistConvert.StrMDB = pstr
                        mpCDistConvert.StrFile = sDatasetPathName
                        bIsOK = mpCDistConvert.ConvertMdb2Dwg(Me.lbMainMessage, Me.ProgressBar2)
                        ' The bar is forced to its maximum after conversion, so the raster
                        ' increment below may throw and is caught.
                        Me.ProgressBar1.Value = Me.ProgressBar1.Maximum
                        If Not bIsOK Then
                            bResult = False
                        End If
                        pWSF = Nothing
                        pWorkspace = Nothing
                    Else
                        '将内容直接输出为DXF文件
                        Dim pWSF As IScratchWorkspaceFactory
                        Dim pStrDwgMDBWS, pStrExtendMDBWS As IWorkspace
                        pWSF = New ScratchWorkspaceFactory
                        pStrExtendMDBWS = pWSF.CreateNewScratchWorkspace
                        pStrDwgMDBWS = pWSF.CreateNewScratchWorkspace
                        Dim pstr As String '当前工作空间的路径
                        pstr = pStrDwgMDBWS.PathName
                        Dim pWriteDXF As New clsPickupDXF
                        pWriteDXF.m_pLayerQueryDefs = Me.m_pLayerQueryDefs
                        pWriteDXF.m_pMap = Me.m_pMap
                        pWriteDXF.m_pPolygon = pClipPolygon
                        pWriteDXF.m_pDXFTemplete = Me.m_pDXFTemplete
                        pWriteDXF.sScale = sScale
                        pWriteDXF.sCodeName = sCode
                        Me.ProgressBar1.Maximum = Me.ProgressBar1.Maximum + 1
                        bIsOK = writeDXF(pStrExtendMDBWS, sDXFpath, sDatasetPathName, lbMainMessage, ProgressBar1, lbLayerMessage, ProgressBar2)
                        ' ReleaseComObject frees the scratch workspace's COM reference at once,
                        ' before any garbage collection.
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(pStrExtendMDBWS)
                        pStrExtendMDBWS = Nothing
                        If Not bIsOK Then
                            bResult = False
                        End If

                    End If

                End If
            End If

            'RasterLayers处理
            Dim pRasterLayer As IRasterLayer
            Dim pRasterDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset
            Dim nLayerBoundary As Long, Pl As Long
            For Pl = 1 To m_pRasterLayerCollection.Count Step 1
                pRasterLayer = m_pRasterLayerCollection.Item(Pl)
                Try
                    ' Same guarded increment as in the IPolygon overload, since the DXF branches
                    ' may have filled the bar.
                    ProgressBar1.Value = ProgressBar1.Value + 1
                Catch ex As Exception : End Try
                lbMainMessage.Text = "开始进行栅格图层数据的提取..."
                ProgressBar1.Refresh()
                lbMainMessage.Refresh()
                Dim sPixelType As String = ""
                Dim sName As String
                sName = System.IO.Path.GetFileNameWithoutExtension(pRasterLayer.Name)
                nLayerBoundary = InStr(1, sName, ".")
                sName = Mid(sName, nLayerBoundary + 1)
                ' A non-empty OID suffix gives names such as "dem_12", so outputs from different
                ' clip objects do not collide.
                If ss <> "" Then
                    sName = sName & "_" & ss
                End If
                Select Case ComboBox1.SelectedIndex
                    Case 0 ' TIFF
                        sName = (txtImageFileName.Text & "\" & sName & ".tif")
                        sPixelType = "TIFF"
                    Case 1 ' GRID
                        sName = (txtImageFileName.Text & "\" & sName)
                        sPixelType = "GRID"
                    Case 2 'IMG
                        sName = (txtImageFileName.Text & "\" & sName & ".img")
                        sPixelType = "IMAGINE Image"
                End Select
                ' The resolution text is converted here, and a non-numeric value throws into the
                ' Catch below.
                pRasterDataset = ClipRaster(pRasterLayer, pClipPolygon, sName, sPixelType, _
                                          CDbl(txtXStep.Text), m_pSpatialReference, lstReport)
                If Not pRasterDataset Is Nothing Then
                    Dim fi As System.IO.FileInfo
                    Dim fid As System.IO.DirectoryInfo
                    Dim fis1 As System.IO.FileInfo
                    Dim fis() As System.IO.FileInfo
                    Dim nSize As Long
                    Dim sMessage As String
                    If sPixelType = "TIFF" Or sPixelType = "IMAGINE Image" Then
                        fi = New System.IO.FileInfo(sName)
                        nSize = fi.Length
                    ElseIf sPixelType = "GRID" Then
                        fid = New System.IO.DirectoryInfo(txtImageFileName.Text)
                        fis = fid.GetFiles()

                        For Each fis1 In fis
                            If System.IO.Path.GetFileNameWithoutExtension(fis1.Name) = sName Then
                                nSize = nSize + fis1.Length
                            End If

                        Next
                    End If
                    nSize = nSize / 1000
                    sMessage = "按自定义绘图裁切数据到" & sPixelType & "图像成功。范围: XMin =" & Format(pEnv.XMin, "########.####") & ",YMin =" & Format(pEnv.YMin, "########.####") & ",XMax =" & Format(pEnv.XMax, "########.####") & ",YMax = " & Format(pEnv.YMax, "########.####")

                Else
                    bResult = False
                End If
            Next
        Catch ex As Exception
            ' The report line marks the interruption, and the remaining layers of this pass are
            ' not extracted.
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            PickupByOneClipGeometry = False
        End Try
    End Function

    ''' <summary>
    ''' The DWG conversion needs a template and a valid extension table. A missing converter fails
    ''' quietly; the other gaps show which setting is missing.
    ''' </summary>
    Private Function bCheckValid() As Boolean
        Try
            ' A missing converter returns False without a message. The template and extension
            ' checks below show which setting is absent.
            If mpCDistConvert Is Nothing Then bCheckValid = False : Exit Function
            If String.IsNullOrEmpty(mpCDistConvert.StrModal) = True Then
                MsgBox("dwg模板文件未设置!", MsgBoxStyle.Information, "提示")
                bCheckValid = False : Exit Function
            End If
            ' The extension table name, the extension object and the table object must all be
            ' present. Any one missing fails the check.
            If String.IsNullOrEmpty(mpCDistConvert.m_strTable) = True Or mpCDistConvert.m_ipExtend Is Nothing Or mpCDistConvert.m_ipTable Is Nothing Then
                MsgBox("扩展属性MDB未设置或设置不正确!", MsgBoxStyle.Information, "提示")
                bCheckValid = False : Exit Function

            End If
            ' Reached only when the template and all three extension settings are present.
            bCheckValid = True
        Catch ex As Exception
            bCheckValid = False
        End Try
    End Function
    ''' <summary>
    ''' Counts the datasets inside each feature dataset plus the standalone feature classes in the
    ''' workspace.
    ''' </summary>
    Private Function GetFeatureClassCount(ByVal pWorkspace As IWorkspace) As Integer
        ' i starts at 0, so a workspace with no feature datasets and no feature classes returns 0.
        Dim i As Integer
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Dim pFDS As IFeatureDataset
        Dim pFDSs As IEnumDataset
        Dim pDSs As IEnumDataset
        Dim pDS As IDataset
        Dim pFC As IFeatureClass

        '计算在数据集中具有要素类的要素数据集个数
        pDSs = pWorkspace.Datasets(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureDataset)
        pDataset = pDSs.Next
        Do Until pDataset Is Nothing
            pFDS = pDataset
            If Not pFDS Is Nothing Then
                ' Subsets counts every dataset inside the feature dataset. A dataset holding three
                ' classes plus one standalone class gives 4.
                pFDSs = pFDS.Subsets
                pDS = pFDSs.Next
                Do Until pDS Is Nothing
                    i = i + 1
                    pDS = pFDSs.Next
                Loop
            End If
            pDataset = pDSs.Next
        Loop

        '计算在空间数据库中没有包含在要素数据集中的简单要素类的个数
        pDSs = Nothing
        pFDSs = Nothing

        pDSs = pWorkspace.Datasets(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass)
        pDataset = pDSs.Next
        Do Until pDataset Is Nothing
            ' Each standalone feature class found at the workspace level adds one to the count.
            pFC = pDataset
            If Not pFC Is Nothing Then
                i = i + 1
            End If
            pDataset = pDSs.Next
        Loop
        GetFeatureClassCount = i
    End Function
    ''' <summary>
    ''' Picks a folder or a file to match what the writers expect. Shapefiles always go to a folder.
    ''' MDB, GDB and DXF ask for one file unless several clip objects are extracted separately, in
    ''' which case a folder holds one file per OID.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Shapefile output always asks for a folder, because each layer becomes its own set of
        ' files inside it.
        If optSHP.Checked Then
            FolderBrowserDialog1.Description = "请选择要保存的SHP所在的目录。"
            If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                TextBox1.Text = FolderBrowserDialog1.SelectedPath
            End If
        ElseIf optMDB.Checked Then
            '如果裁切对象只有一个，让用户输入一个文件名称，其他情况则让用户输入一个目录存放数据
            If m_ClipgeometryCollection Is Nothing Then
                SaveFileDialog1.Title = ("请选择要保存的个人空间数据库（MDB）名")
                SaveFileDialog1.Filter = "个人空间数据库（MDB）文件(*.mdb)|*.mdb"
                If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                    TextBox1.Text = SaveFileDialog1.FileName
                End If
            Else
                ' Several clip objects with union off means one database per OID, matching the
                ' paths pickupData builds in that case.
                If m_ClipgeometryCollection.Count > 1 Then
                    '如果裁切对象合并选项被选中，表示合并到一个数据库中
                    If chbFeatureUnion.Checked = False Then
                        FolderBrowserDialog1.Description = ("请选择要保存的个人空间数据库所在的目录。")
                        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                            TextBox1.Text = FolderBrowserDialog1.SelectedPath
                        End If
                    Else
                        SaveFileDialog1.Title = ("请选择要保存的个人空间数据库（MDB）名")
                        SaveFileDialog1.Filter = "个人空间数据库（MDB）文件(*.mdb)|*.mdb"
                        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                            TextBox1.Text = SaveFileDialog1.FileName
                        End If
                    End If
                Else
                    SaveFileDialog1.Title = ("请选择要保存的个人空间数据库（MDB）名")
                    SaveFileDialog1.Filter = "个人空间数据库（MDB）文件(*.mdb)|*.mdb"

                    If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        TextBox1.Text = SaveFileDialog1.FileName
                    End If
                End If

            End If
        ElseIf optFileGDB.Checked Then
            If m_ClipgeometryCollection Is Nothing Then
                SaveFileDialog1.Title = ("请选择要保存的文件型个人空间数据库名")
                SaveFileDialog1.Filter = "文件型个人空间数据库文件(*.gdb)|*.gdb"
                If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                    TextBox1.Text = SaveFileDialog1.FileName
                End If
            Else
                If m_ClipgeometryCollection.Count > 1 Then
                    '如果裁切对象合并选项被选中，表示合并到一个数据库中
                    If chbFeatureUnion.Checked = False Then
                        FolderBrowserDialog1.Description = ("请选择要保存的个人空间数据库所在的目录。")
                        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                            TextBox1.Text = FolderBrowserDialog1.SelectedPath
                        End If
                    Else
                        SaveFileDialog1.Title = ("请选择要保存的文件型个人空间数据库名")
                        SaveFileDialog1.Filter = "文件型个人空间数据库文件(*.gdb)|*.gdb"
                        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                            TextBox1.Text = SaveFileDialog1.FileName
                        End If
                    End If
                Else
                    SaveFileDialog1.Title = ("请选择要保存的文件型个人空间数据库名")
                    SaveFileDialog1.Filter = "文件型个人空间数据库文件(*.gdb)|*.gdb"
                    If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        TextBox1.Text = SaveFileDialog1.FileName
                    End If
                End If
            End If
        ElseIf optFileDXF.Checked Then
            'AR 20090512 DXF
            If m_ClipgeometryCollection Is Nothing Then
                SaveFileDialog1.Title = ("请选择要保存的DXF文件名")
                SaveFileDialog1.Filter = "DXF文件(*.dxf)|*.dxf"
                If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                    TextBox1.Text = SaveFileDialog1.FileName
                    ' For DXF the raster folder follows the chosen file's folder, so images land
                    ' next to the drawing.
                    txtImageFileName.Text = My.Computer.FileSystem.GetParentPath(TextBox1.Text)
                End If
            Else
                If m_ClipgeometryCollection.Count > 1 Then
                    '如果裁切对象合并选项被选中，表示合并到一个数据库中
                    If chbFeatureUnion.Checked = False Then
                        FolderBrowserDialog1.Description = ("请选择要保存的DXF文件所在的目录。")
                        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                            TextBox1.Text = FolderBrowserDialog1.SelectedPath
                            txtImageFileName.Text = TextBox1.Text
                        End If
                    Else
                        SaveFileDialog1.Title = ("请选择要保存的DXF文件名")
                        SaveFileDialog1.Filter = "DXF文件(*.dxf)|*.dxf"
                        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                            TextBox1.Text = SaveFileDialog1.FileName
                            txtImageFileName.Text = My.Computer.FileSystem.GetParentPath(TextBox1.Text)
                        End If
                    End If
                Else
                    SaveFileDialog1.Title = ("请选择要保存的DXF文件名")
                    SaveFileDialog1.Filter = "DXF文件(*.dxf)|*.dxf"
                    If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        TextBox1.Text = SaveFileDialog1.FileName
                        txtImageFileName.Text = My.Computer.FileSystem.GetParentPath(TextBox1.Text)
                    End If
                End If
            End If
        End If
        ' A cancelled dialog leaves TextBox1 unchanged. An empty path keeps Next disabled.
        If Trim(TextBox1.Text) = "" Then
            WizardControl1.NextButtonEnabled = False
        Else
            ' The raster output folder defaults to the folder of the vector output.
            txtImageFileName.Text = My.Computer.FileSystem.GetParentPath(TextBox1.Text)
            ' For DXF, Next stays disabled until one of the DXF sub-options has been confirmed and
            ' has set bolStrikeDXF.
            If bolStrikeDXF = True Then
                WizardControl1.NextButtonEnabled = True
            End If
        End If
        ' Public copy of the chosen path for the caller.
        StrPathName = TextBox1.Text
    End Sub

    ''' <summary>
    ''' The folder browser opens at the current image folder. An empty folder keeps Next disabled.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        FolderBrowserDialog1.Description = ("请选择要保存的图像的目录名。")
        ' The browser opens at the current image folder, which Button5_Click may already have set
        ' to the vector output's parent folder.
        FolderBrowserDialog1.SelectedPath = txtImageFileName.Text
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtImageFileName.Text = FolderBrowserDialog1.SelectedPath
        End If
        If Trim(txtImageFileName.Text) = "" Then
            WizardControl1.NextButtonEnabled = False
        Else
            WizardControl1.NextButtonEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' Extent edits need max strictly greater than min on both axes. If the buffer box is checked,
    ''' the buffer text must also be numeric.
    ''' </summary>
    Private Sub txtXMin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtXMin.TextChanged
        ' Skipped while InitForm is filling the boxes, so partial values set during initialisation
        ' never toggle Next.
        If m_bInit Then Return
        If IsNumeric(txtXMax.Text) And IsNumeric(txtXMin.Text) And IsNumeric(txtYMax.Text) And IsNumeric(txtYMin.Text) Then
            ' Max must be strictly greater. XMin 5 and XMax 5 disables Next here, although the
            ' layer-step check lets equal values pass.
            If CDbl(txtXMax.Text) <= CDbl(txtXMin.Text) Or CDbl(txtYMax.Text) <= CDbl(txtYMin.Text) Then
                WizardControl1.NextButtonEnabled = False
            Else
                If chkScale.Checked And IsNumeric(txtScale.Text) Then
                    WizardControl1.NextButtonEnabled = True
                ElseIf Not chkScale.Checked Then
                    WizardControl1.NextButtonEnabled = True
                Else
                    WizardControl1.NextButtonEnabled = False
                End If
            End If
        Else
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same rule as txtXMin_TextChanged. All four boxes are re-read whichever one changed, so
    ''' fixing any box can re-enable Next.
    ''' </summary>
    Private Sub txtXMax_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtXMax.TextChanged
        If m_bInit Then Return
        If IsNumeric(txtXMax.Text) And IsNumeric(txtXMin.Text) And IsNumeric(txtYMax.Text) And IsNumeric(txtYMin.Text) Then
            If CDbl(txtXMax.Text) <= CDbl(txtXMin.Text) Or CDbl(txtYMax.Text) <= CDbl(txtYMin.Text) Then
                WizardControl1.NextButtonEnabled = False
            Else
                If chkScale.Checked And IsNumeric(txtScale.Text) Then
                    WizardControl1.NextButtonEnabled = True
                ElseIf Not chkScale.Checked Then
                    WizardControl1.NextButtonEnabled = True
                Else
                    WizardControl1.NextButtonEnabled = False
                End If
            End If
        Else
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same extent rule. A non-numeric value in any of the four boxes disables Next.
    ''' </summary>
    Private Sub txtYMin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYMin.TextChanged
        If m_bInit Then Return
        If IsNumeric(txtXMax.Text) And IsNumeric(txtXMin.Text) And IsNumeric(txtYMax.Text) And IsNumeric(txtYMin.Text) Then
            If CDbl(txtXMax.Text) <= CDbl(txtXMin.Text) Or CDbl(txtYMax.Text) <= CDbl(txtYMin.Text) Then
                WizardControl1.NextButtonEnabled = False
            Else
                If chkScale.Checked And IsNumeric(txtScale.Text) Then
                    WizardControl1.NextButtonEnabled = True
                ElseIf Not chkScale.Checked Then
                    WizardControl1.NextButtonEnabled = True
                Else
                    WizardControl1.NextButtonEnabled = False
                End If
            End If
        Else
            WizardControl1.NextButtonEnabled = False
        End If

    End Sub

    ''' <summary>
    ''' Same extent rule. When the buffer box is checked, a non-numeric buffer also keeps Next off.
    ''' </summary>
    Private Sub txtYMax_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYMax.TextChanged
        If m_bInit Then Return
        If IsNumeric(txtXMax.Text) And IsNumeric(txtXMin.Text) And IsNumeric(txtYMax.Text) And IsNumeric(txtYMin.Text) Then
            If CDbl(txtXMax.Text) <= CDbl(txtXMin.Text) Or CDbl(txtYMax.Text) <= CDbl(txtYMin.Text) Then
                WizardControl1.NextButtonEnabled = False
            Else
                If chkScale.Checked And IsNumeric(txtScale.Text) Then
                    WizardControl1.NextButtonEnabled = True
                ElseIf Not chkScale.Checked Then
                    WizardControl1.NextButtonEnabled = True
                Else
                    WizardControl1.NextButtonEnabled = False
                End If
            End If
        Else
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' An empty or non-numeric buffer is reset to "0". That assignment raises this handler again,
    ''' and the nested run then sees a valid number.
    ''' </summary>
    Private Sub txtScale_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtScale.TextChanged
        ' Skipped during InitForm, so setting the buffer text there does not check the box or
        ' change Next.
        If m_bInit Then Return
        If Trim(txtScale.Text) = "" Or Not IsNumeric(txtScale.Text) Then
            txtScale.Text = "0"
        End If
        If chkScale.Checked And IsNumeric(txtScale.Text) Then
            ' A zero or positive buffer with a valid extent enables Next, unless the rule below
            ' applies.
            If CDbl(txtScale.Text) >= 0 And CDbl(txtXMax.Text) >= CDbl(txtXMin.Text) And CDbl(txtYMax.Text) >= CDbl(txtYMin.Text) Then
                WizardControl1.NextButtonEnabled = True
                ' When a buffer is required, 0 is not accepted: the box is unchecked and Next is
                ' disabled.
                If m_MustBuffer And CDbl(txtScale.Text) = 0 Then
                    ' Unchecking raises chkScale_CheckStateChanged. When a buffer is required,
                    ' that handler also disables Next.
                    chkScale.Checked = False
                    WizardControl1.NextButtonEnabled = False
                End If
            End If
        ElseIf Not (chkScale.Checked) Then
            If IsNumeric(txtScale.Text) Then
                ' Typing a positive buffer checks the buffer box automatically.
                If CDbl(txtScale.Text) > 0 And CDbl(txtXMax.Text) >= CDbl(txtXMin.Text) And CDbl(txtYMax.Text) >= CDbl(txtYMin.Text) Then
                    ' Checking the box raises chkScale_CheckStateChanged. With a required buffer
                    ' and a value above 0 it enables Next as well. Typing "5" therefore checks the
                    ' box and enables Next.
                    chkScale.Checked = True
                    WizardControl1.NextButtonEnabled = True
                End If
            End If
        Else
            WizardControl1.NextButtonEnabled = False
        End If

    End Sub

    Public WriteOnly Property ScatterSR() As ESRI.ArcGIS.Geometry.ISpatialReference
        Set(ByVal Value As ESRI.ArcGIS.Geometry.ISpatialReference)
        End Set
    End Property

    ''' <summary>
    ''' Handles both radio buttons. The project name is only editable for update output.
    ''' </summary>
    Private Sub OptionOutput_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptionUpdate.CheckedChanged, OptionOutput.CheckedChanged
        ' The project name and its label are usable only when distribute output is not selected.
        Label11.Enabled = Not (OptionOutput.Checked)
        tbUpdateProjectName.Enabled = Not (OptionOutput.Checked)
    End Sub

    ''' <summary>
    ''' Shapefile output cannot be used for update, so distribute output is forced.
    ''' </summary>
    Private Sub optSHP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSHP.Click
        Label9.Text = "输入要输出文件的路径名称："
        OptionOutput.Checked = True
        OptionUpdate.Enabled = False
        ' The DXF sub-options are disabled for every non-DXF format.
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        ' Set back to True so Button5_Click can enable Next once a path is chosen.
        bolStrikeDXF = True
    End Sub

    Private Sub optFileGDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileGDB.Click
        Label9.Text = "输入要输出文件型空间数据库名称："
        OptionOutput.Checked = True
        ' FileGDB output allows the update option, but distribute output is selected first.
        OptionUpdate.Enabled = True
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        bolStrikeDXF = True
    End Sub

    Private Sub optMDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMDB.Click
        Label9.Text = "输入要输出文件名称："
        ' MDB leaves the distribute and update choice as it was and only enables update.
        OptionUpdate.Enabled = True
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        bolStrikeDXF = True
    End Sub

    ''' <summary>
    ''' Picking DXF disables Next until optOut or optCut has been confirmed.
    ''' </summary>
    Private Sub optFileDXF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileDXF.Click
        'AR 20090512 DXF
        Label9.Text = "输入要输出文件名称："
        OptionOutput.Checked = True
        OptionUpdate.Enabled = False
        ' The DXF sub-options become available. optOut or optCut must then be confirmed before
        ' Next is enabled again.
        GBoxDXF.Enabled = True
        WizardControl1.NextButtonEnabled = False
        bolStrikeDXF = False '使DXF不可输出
    End Sub


    ''' <summary>
    ''' Acts only when the caller requires a buffer. Unchecking blocks Next, and checking re-enables
    ''' it only for a buffer above 0.
    ''' </summary>
    Private Sub chkScale_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkScale.CheckStateChanged

        ' Nothing happens unless a buffer is required. Without that requirement the TextChanged
        ' handlers decide Next.
        If m_MustBuffer Then
            If chkScale.CheckState = CheckState.Unchecked Then
                WizardControl1.NextButtonEnabled = False
            ElseIf chkScale.CheckState = CheckState.Checked And IsNumeric(txtScale.Text) Then
                ' A buffer of 0 leaves Next unchanged here, so it stays disabled after unchecking,
                ' or after txtScale_TextChanged disabled it.
                If CDbl(txtScale.Text) > 0 Then
                    WizardControl1.NextButtonEnabled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancelling the dialog unchecks the option and keeps Next disabled. Otherwise its path, scale
    ''' and code are kept for the direct DXF branch.
    ''' </summary>
    Private Sub optOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOut.Click
        'AR 20090512 DXF 开始
        Dim pStrikeCondi As New FrmStrikeCondition
        ' The dialog is modal, and its diaglogResult flag says whether the settings were
        ' confirmed.
        pStrikeCondi.ShowDialog()
        If pStrikeCondi.diaglogResult = False Then
            optOut.Checked = False
            bolStrikeDXF = False
            WizardControl1.NextButtonEnabled = False
            Exit Sub
        End If
        ' These values are read later by the direct-DXF branch of PickupByOneClipGeometry for this
        ' run.
        sDXFpath = pStrikeCondi.sDXFPath
        sScale = pStrikeCondi.sScale
        sCode = pStrikeCondi.sCode
        'AR 20090512 DXF 结束
        bolStrikeDXF = True '当输出分层数据集时让下一步生效
        ' Next is enabled only once an output path exists, so confirming the sub-option before
        ' choosing a path still leaves Next off.
        If Not (Me.TextBox1.Text = "") Then
            WizardControl1.NextButtonEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' A fresh converter is configured in the settings dialog and then replaced by the dialog's
    ''' object. Next was cleared first, so any exception leaves it disabled.
    ''' </summary>
    Private Sub optCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCut.Click
        Dim pfrm As frmConvertSetting
        Try
            WizardControl1.NextButtonEnabled = False
            pfrm = New frmConvertSetting()
            ' A new converter is created on every click, so settings from an earlier confirmation
            ' are not kept.
            mpCDistConvert = New CDistConvert
            pfrm.InitForm(mpCDistConvert)
            pfrm.ShowDialog(Me)
            If pfrm.DialogResult = Windows.Forms.DialogResult.Cancel Then
                optCut.Checked = False

                bolStrikeDXF = False '当输出分层数据集时让下一步失效
                WizardControl1.NextButtonEnabled = False
                Exit Sub

            End If
            ' The dialog's own converter object replaces the one created above, and bCheckValid
            ' then validates that object.
            mpCDistConvert = pfrm.DistConvertObject
            ' An incomplete template or extension setup unchecks the option.
            If Not bCheckValid() = True Then
                optCut.Checked = False
                bolStrikeDXF = False '当输出分层数据集时让下一步失效
                WizardControl1.NextButtonEnabled = False
                Exit Sub
            Else
                bolStrikeDXF = True
            End If
            ' Next is enabled only when a path is already in TextBox1. Otherwise Button5_Click
            ' enables it once a path is chosen.
            If Not String.IsNullOrEmpty(TextBox1.Text) = True Then
                WizardControl1.NextButtonEnabled = True
            End If

        Catch ex As Exception

        End Try


    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ComboBox1.SelectedIndex = ComboBox1.SelectedIndex
    End Sub
End Class
