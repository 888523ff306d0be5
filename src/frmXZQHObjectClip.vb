''' <summary>
''' Runs a wizard that clips chosen map layers to region polygons from a shapefile, or to a typed
''' rectangle, and exports the result as shapefiles, personal or file geodatabases, DXF or raster
''' files. InitForm must run first: it binds the map and its spatial reference, lists the visible
''' layers in ListBox1 and fills CheckedListBox1 through initXZQHList. The Next handler turns the
''' checked names into projected polygons, and GetSelectedLayer splits the layers moved to ListBox2
''' into feature and raster collections. Finish runs pickupData, which builds one clip polygon or
''' one per region and passes each to PickupByOneClipGeometry, whose format branches call the writer
''' classes and log to lstReport.
''' </summary>
Public Class frmXZQHObjectClip

    ''' <summary>
    ''' Region feature class opened by initXZQHList; the Next handler queries it by Name for each
    ''' checked entry, so it must be set before step 0 is left.
    ''' </summary>
    Dim m_pXZQHFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
    Dim m_bShapeUnion As Boolean
    ''' <summary>
    ''' 1-based collection of region polygons, each projected into m_pSpatialReference when step 0
    ''' is left; pickupData reads it with the same index as m_SelectXZQHCollection to pair a polygon
    ''' with its name.
    ''' </summary>
    Dim m_ClipgeometryCollection As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Checked region names in list order, one per checked item; pickupData uses them for progress
    ''' text and for per-region output and raster names.
    ''' </summary>
    Dim m_SelectXZQHCollection As Microsoft.VisualBasic.Collection

    ''用户选择的目标地图变量
    Public m_pMap As ESRI.ArcGIS.Carto.IMap

    ''用于输出的图层集合
    Dim m_pRasterLayerCollection As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Feature layers chosen in ListBox2, rebuilt by GetSelectedLayer each time step 1 is left;
    ''' pickupData sizes the progress bar from its count plus the raster count.
    ''' </summary>
    Dim m_pFeatureLayerCollection As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Target coordinate system taken from the map in InitForm: the region polygons, the typed
    ''' rectangle, the raster cell size and every writer call use it.
    ''' </summary>
    Dim m_pSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
    ''' <summary>
    ''' Set by GetSelectedLayer when at least one raster layer was chosen; the Next handler uses it
    ''' to decide whether the raster output page is needed.
    ''' </summary>
    Dim m_bHasRaster As Boolean
    ''' <summary>
    ''' Set by GetSelectedLayer when at least one feature layer was chosen; PickupByOneClipGeometry
    ''' runs its vector branch only when this is True, and the Next handler skips the vector output
    ''' page when it is False.
    ''' </summary>
    Dim m_bHasFeatureLayer As Boolean
    Dim NoDataValue As Double
#Region "-------2008-03-13------"
    ''' <summary>
    ''' Read by GetSelectedLayer to preselect the raster output format: values 0, 3 and 6 pick
    ''' ComboBox1 index 0, every other value index 1.
    ''' </summary>
    Dim m_pPixelType As Integer
#End Region
    ''' <summary>
    ''' True from the constructor through InitForm, so the coordinate and buffer TextChanged
    ''' handlers return at once instead of toggling the Next button; InitForm and the step 0 branch
    ''' set it back to False.
    ''' </summary>
    Dim m_bInit As Boolean
    ''' <summary>
    ''' Public switch: when True, leaving step 1 also needs chkScale checked and a numeric txtScale
    ''' before Next is enabled.
    ''' </summary>
    Public m_MustBuffer As Boolean
    ''用来存储图层查询条件的集合
    Dim m_pLayerQueryDefs As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Created in the constructor and passed unchanged to the DXF writer in the template branch of
    ''' PickupByOneClipGeometry.
    ''' </summary>
    Dim m_pDXFTemplete As clsDXFTemplete

    ''' <summary>
    ''' Created afresh in optCut_Click and replaced by the object the settings dialog returns; only
    ''' the non-template DXF branch uses it, to turn the scratch workspace into the output file.
    ''' </summary>
    Dim mpCDistConvert As CDistConvert
    ''' <summary>
    ''' Copied from optOut.Checked at the start of pickupData; True sends DXF output through the
    ''' template writer and Utilities.writeDXF instead of mpCDistConvert.
    ''' </summary>
    Dim bolExpDXF As Boolean

    ''' <summary>
    ''' Template path, scale and code returned by FrmStrikeCondition in optOut_Click and handed to
    ''' the template DXF writer.
    ''' </summary>
    Dim sDXFpath As String
    Dim sScale As String
    Dim sCode As String
    ''' <summary>
    ''' Gate for the output-path button: Button5_Click enables Next only while this is True. Picking
    ''' DXF clears it until optOut or optCut completes its dialog; the other format buttons set it
    ''' True.
    ''' </summary>
    Dim bolStrikeDXF As Boolean

#Region "----从数据库中得到行政区划列表----"
    ''' <summary>
    ''' Opens the shapefile workspace under the program folder, reads the Name value of every
    ''' feature in cursor order into CheckedListBox1 and keeps the class in m_pXZQHFC. Returns False
    ''' after a message when the class is Nothing or has no Name field; a name shared by several
    ''' features is listed once per feature.
    ''' </summary>
    Function initXZQHList() As Boolean
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pFeatureWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim pWorkspaceFactory As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass

        ' Resolved against the executable's folder, not the working directory, so the region data
        ' has to sit in a SystemData subfolder beside the program.
        Dim sPath As String = My.Application.Info.DirectoryPath + "\SystemData"
        Dim sFeatureClassName As String = "HN_DLG_BOU_PY"


        '－－打开一个工作空间下的图层
        pFeatureWorkspace = pWorkspaceFactory.OpenFromFile(sPath, 0)
        pFeatureClass = pFeatureWorkspace.OpenFeatureClass(sFeatureClassName)

        If pFeatureClass Is Nothing Then
            MsgBox("没有发现" & sFeatureClassName & "图层，缺少行政区划图层有问题，本程序不能进行。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "错误")
            Return False
        End If

        ' FindField returns -1 when the field is missing; the same Name field is used in the where
        ' clause the Next handler builds for each checked entry.
        Dim iFieldIndex As Integer = pFeatureClass.FindField("Name")
        If iFieldIndex = -1 Then
            MsgBox("没有发现Name字段，行政区划图层有问题，本程序不能进行。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "错误")
            Return False
        End If
        ' A Nothing filter returns every feature; the loop stops when NextFeature returns Nothing,
        ' so an empty class leaves the list empty.
        pFeatureCursor = pFeatureClass.Search(Nothing, False)
        pFeature = pFeatureCursor.NextFeature
        Do Until pFeature Is Nothing
            Me.CheckedListBox1.Items.Add(pFeature.Value(iFieldIndex))
            pFeature = pFeatureCursor.NextFeature
        Loop

        '－－设置全局的要素类，因为后面的操作要使用
        m_pXZQHFC = pFeatureClass

        ' m_pXZQHFC is assigned just above only after both checks pass, so it is never left
        ' pointing at a class without a Name field.
        Return True
    End Function
#End Region

#Region "-------------------------向导控件事件---------------------"
    ''' <summary>
    ''' Moving back lands on a page whose input was already accepted, so Next is enabled without
    ''' revalidating.
    ''' </summary>
    Private Sub WizardControl1_BackButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardClickEventArgs) Handles WizardControl1.BackButtonClick
        Try
            WizardControl1.NextButtonEnabled = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes only after a Yes answer; No leaves the wizard on the current page.
    ''' </summary>
    Private Sub WizardControl1_CancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WizardControl1.CancelButtonClick
        If MsgBox("你真的要退出数据提取系统吗？", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "确认退出") = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' All export work happens here; the earlier pages only gather settings.
    ''' </summary>
    Private Sub WizardControl1_FinishButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WizardControl1.FinishButtonClick
        pickupData()
    End Sub

    ''' <summary>
    ''' Works from sender.CurrentStepIndex: step 0 builds the region polygons and their combined
    ''' extent, step 1 rebuilds the layer collections and checks the extent, steps 2 and 3 may skip
    ''' an output page and check the chosen paths. Each branch sets NextButtonEnabled; an exception
    ''' is shown in a message box and leaves the state as the branch left it.
    ''' </summary>
    Private Sub WizardControl1_NextButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardNextButtonClickEventArgs) Handles WizardControl1.NextButtonClick
        Dim i As Long
        Dim bIsSelect As Boolean
        Dim m_IphuEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pPolygon As ESRI.ArcGIS.Geometry.IPolygon
        Dim pGeometry As ESRI.ArcGIS.Geometry.IGeometry
        Dim pQueryFilter As ESRI.ArcGIS.Geodatabase.IQueryFilter
        Try
            WizardControl1.NextButtonText = "下一步"

            Select Case sender.CurrentStepIndex
                Case 0
                    ' Scans for the first checked item; bIsSelect ends True as soon as one is
                    ' found and the scan stops there.
                    i = 0
                    bIsSelect = False
                    Do
                        If CheckedListBox1.GetItemChecked(i) Then
                            bIsSelect = True
                            Exit Do
                        End If
                        i = i + 1
                        If i = CheckedListBox1.Items.Count Then Exit Do
                    Loop
                    If Not bIsSelect Then
                        WizardControl1.NextButtonEnabled = False
                    Else
                        WizardControl1.NextButtonEnabled = True
                    End If
                    ' Both collections are emptied first, so pressing Next on step 0 again after
                    ' going back rebuilds them from the current checks instead of appending.
                    m_ClipgeometryCollection.Clear()
                    m_SelectXZQHCollection.Clear()

                    '----获取所有的被选择的行政区划名的要素类------
                    pQueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilterClass
                    ' Second pass over every item: each checked name goes into
                    ' m_SelectXZQHCollection and the polygon of its first matching feature into
                    ' m_ClipgeometryCollection.
                    i = 0
                    Do
                        If CheckedListBox1.GetItemChecked(i) Then
                            m_SelectXZQHCollection.Add(CheckedListBox1.Items(i))
                            '－－开始查询
                            pQueryFilter.WhereClause = "Name ='" & Replace(CStr(CheckedListBox1.Items(i)), "'", "''") & "'"
                            ' The where clause set just above doubles single quotes so the name
                            ' stays one SQL literal: A'B becomes Name ='A''B'. A recycling cursor
                            ' suffices since only the first matching feature is read.
                            pFeatureCursor = m_pXZQHFC.Search(pQueryFilter, True)
                            pFeature = pFeatureCursor.NextFeature
                            If Not pFeature Is Nothing Then
                                pPolygon = pFeature.Shape
                                ' Project changes the polygon in place, so the stored polygon, its
                                ' envelope and all later clipping use the map's coordinate system.
                                pPolygon.Project(m_pSpatialReference)
                                m_ClipgeometryCollection.Add(pPolygon)
                            End If
                            pFeatureCursor = Nothing
                        End If
                        i = i + 1
                        If i = CheckedListBox1.Items.Count Then Exit Do
                    Loop

                    pQueryFilter = Nothing
                    ' Forces a collection after the cursors and filter are dropped, so their COM
                    ' wrappers can be finalized before the extent is computed.
                    System.GC.Collect()
                    m_IphuEnvelope = Nothing
                    ' A fresh envelope in the map's spatial reference is grown by Union to cover
                    ' every region: regions spanning (0,0)-(10,5) and (8,3)-(20,12) give
                    ' (0,0)-(20,12).
                    m_IphuEnvelope = New ESRI.ArcGIS.Geometry.EnvelopeClass
                    m_IphuEnvelope.SpatialReference = m_pSpatialReference

                    For i = 1 To m_ClipgeometryCollection.Count
                        pGeometry = m_ClipgeometryCollection.Item(i)
                        pEnv = pGeometry.Envelope
                        pEnv.Project(m_pSpatialReference)
                        m_IphuEnvelope.Union(pEnv)
                    Next
                    ' When no envelope exists the four boxes are zeroed and unlocked for typing;
                    ' otherwise they show the union's bounds and are locked, together with their
                    ' labels, because the extent then comes from the regions.
                    If m_IphuEnvelope Is Nothing Then
                        Me.txtXMin.Text = "0"
                        Me.txtYMin.Text = "0"

                        Me.txtXMax.Text = "0"
                        Me.txtYMax.Text = "0"

                        Me.txtXMin.Enabled = True
                        Me.txtYMin.Enabled = True

                        Me.txtXMax.Enabled = True
                        Me.txtYMax.Enabled = True

                        Me.Label5.Enabled = True
                        Me.Label7.Enabled = True
                        Me.Label6.Enabled = True
                        Me.Label8.Enabled = True

                        Me.txtXMin.ReadOnly = False
                        Me.txtYMin.ReadOnly = False

                        Me.txtXMax.ReadOnly = False
                        Me.txtYMax.ReadOnly = False
                    Else
                        Me.txtXMin.Text = m_IphuEnvelope.XMin
                        Me.txtYMin.Text = m_IphuEnvelope.YMin

                        Me.txtXMax.Text = m_IphuEnvelope.XMax
                        Me.txtYMax.Text = m_IphuEnvelope.YMax

                        Me.txtXMin.Enabled = False
                        Me.txtYMin.Enabled = False

                        Me.txtXMax.Enabled = False
                        Me.txtYMax.Enabled = False

                        Me.Label5.Enabled = False
                        Me.Label7.Enabled = False
                        Me.Label6.Enabled = False
                        Me.Label8.Enabled = False

                        Me.txtXMin.ReadOnly = True
                        Me.txtYMin.ReadOnly = True

                        Me.txtXMax.ReadOnly = True
                        Me.txtYMax.ReadOnly = True
                    End If
                    ' Cleared again here so later typing in the coordinate and buffer boxes is
                    ' validated by their TextChanged handlers.
                    m_bInit = False
                Case 1
                    ' Rebuilds the feature and raster layer collections from ListBox2 before the
                    ' later pages read m_bHasFeatureLayer and m_bHasRaster.
                    GetSelectedLayer()
                    If m_ClipgeometryCollection Is Nothing Then
                        WizardControl1.NextButtonEnabled = False
                        Me.chbFeatureUnion.Visible = False
                        Exit Sub
                    End If
                    ' With one region there is nothing to merge, so the union option is hidden.
                    If m_ClipgeometryCollection.Count = 1 Then
                        Me.chbFeatureUnion.Visible = False
                    End If
                    '--判断输入
                    If IsNumeric(Me.txtXMax.Text) And IsNumeric(Me.txtXMin.Text) And IsNumeric(Me.txtYMax.Text) And IsNumeric(Me.txtYMin.Text) Then
                        ' Rejects an inverted box only; equal bounds pass here because the test is
                        ' strict, e.g. XMin 5 and XMax 5 still enable Next.
                        If CDbl(Me.txtXMax.Text) < CDbl(Me.txtXMin.Text) Or CDbl(Me.txtYMax.Text) < CDbl(Me.txtYMin.Text) Then
                            WizardControl1.NextButtonEnabled = False
                        Else
                            ' When buffering is required, a numeric buffer distance with chkScale
                            ' checked is needed as well.
                            If m_MustBuffer Then
                                '--
                                If Me.chkScale.Checked And IsNumeric(Me.txtScale.Text) Then
                                    WizardControl1.NextButtonEnabled = True
                                Else
                                    WizardControl1.NextButtonEnabled = False
                                End If
                            Else
                                WizardControl1.NextButtonEnabled = True
                            End If
                        End If
                    Else
                        WizardControl1.NextButtonEnabled = False
                    End If
                Case 2
                    '-----------判断选择的图层是否包括了矢量和影像图层----
                    If Not m_bHasFeatureLayer Then
                        '----------只有影像图层----------
                        sender.CurrentStepIndex = sender.CurrentStepIndex + 1
                        ' Without feature layers the step index was just advanced one extra place
                        ' to skip the vector output page, so Next depends on the raster folder box
                        ' here.
                        If Trim(txtImageFileName.Text) = "" Then
                            WizardControl1.NextButtonEnabled = False
                        Else
                            WizardControl1.NextButtonEnabled = True
                        End If
                    Else
                        ' TextBox1 holds the vector output path or folder chosen in Button5_Click;
                        ' blank or whitespace keeps Next disabled.
                        If Trim(TextBox1.Text) = "" Then
                            WizardControl1.NextButtonEnabled = False
                        Else
                            WizardControl1.NextButtonEnabled = True
                        End If
                    End If

                Case 3
                    ' Feature layers without rasters need no raster page, so the index is advanced
                    ' past it; otherwise the raster folder must be non-blank.
                    If m_bHasFeatureLayer And m_bHasRaster = False Then
                        sender.CurrentStepIndex = sender.CurrentStepIndex + 1
                    Else
                        If Trim(txtImageFileName.Text) = "" Then
                            WizardControl1.NextButtonEnabled = False
                        Else
                            WizardControl1.NextButtonEnabled = True
                        End If
                    End If
                ' Later steps need no checks before moving on.
                Case 4
                Case 5
            End Select
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Moves every selected ListBox1 item to ListBox2. SelectedIndices(0) is read afresh each pass
    ''' because removing an item shifts the later indices: with items 1 and 3 selected, item 1 moves
    ''' first, then the old item 3, now at index 2. Next is enabled only while ListBox2 holds at
    ''' least one layer.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOneIn1.Click
        Do While ListBox1.SelectedIndices.Count > 0
            Me.ListBox2.Items.Add(Me.ListBox1.Items.Item(ListBox1.SelectedIndices(0)))
            Me.ListBox1.Items.RemoveAt(ListBox1.SelectedIndices(0))
        Loop
        Me.ListBox1.ClearSelected()
        If Not (Me.ListBox1.Items.Count = 0) Then
            Me.cmdAllIn1.Enabled = True
        Else
            Me.cmdAllIn1.Enabled = False
        End If
        Me.cmdOneIn1.Enabled = False

        If Not (Me.ListBox2.Items.Count = 0) Then
            Me.cmdAllOut1.Enabled = True
            Me.WizardControl1.NextButtonEnabled = True
        Else
            Me.cmdAllOut1.Enabled = False
            Me.WizardControl1.NextButtonEnabled = False
        End If
    End Sub
#Region "-----------输出图层选择  循环事件 - 插入--------------"
    ''' <summary>
    ''' Copies all ListBox1 items to ListBox2 in order, then clears ListBox1; both move-in buttons
    ''' are disabled since nothing remains to move.
    ''' </summary>
    Private Sub cmdAllIn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllIn1.Click
        Dim i As Integer
        For i = 0 To Me.ListBox1.Items.Count - 1
            Me.ListBox2.Items.Add(Me.ListBox1.Items.Item(i))
        Next
        Me.ListBox1.Items.Clear()
        Me.cmdOneIn1.Enabled = False
        Me.cmdAllIn1.Enabled = False
        If Not (Me.ListBox2.Items.Count = 0) Then
            Me.cmdAllOut1.Enabled = True
            Me.WizardControl1.NextButtonEnabled = True
        Else
            Me.cmdAllOut1.Enabled = False
            Me.WizardControl1.NextButtonEnabled = False
        End If
    End Sub
#End Region
#Region "-----------输出图层选择------------"
    ''' <summary>
    ''' Mirror of cmdAllIn1_Click: returns every chosen layer to ListBox1, which leaves ListBox2
    ''' empty and so disables Next.
    ''' </summary>
    Private Sub cmdAllOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllOut1.Click
        Dim i As Integer
        For i = 0 To Me.ListBox2.Items.Count - 1
            Me.ListBox1.Items.Add(ListBox2.Items.Item(i))
        Next
        Me.ListBox2.Items.Clear()
        Me.cmdOneOut1.Enabled = False
        Me.cmdAllOut1.Enabled = False
        If Not (Me.ListBox1.Items.Count = 0) Then
            Me.cmdAllIn1.Enabled = True
        Else
            Me.cmdAllIn1.Enabled = False
        End If
        If Not (Me.ListBox2.Items.Count = 0) Then
            Me.WizardControl1.NextButtonEnabled = True
        Else
            Me.WizardControl1.NextButtonEnabled = False
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Mirror of the single move-in button, using the same first-selected-index loop on ListBox2.
    ''' </summary>
    Private Sub cmdOneOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOneOut1.Click
        Do While Me.ListBox2.SelectedIndices.Count > 0
            Me.ListBox1.Items.Add(Me.ListBox2.Items.Item(ListBox2.SelectedIndices(0)))
            Me.ListBox2.Items.RemoveAt(ListBox2.SelectedIndices(0))
        Loop
        Me.ListBox2.ClearSelected()
        If Not (Me.ListBox1.Items.Count = 0) Then
            Me.cmdAllIn1.Enabled = True
        Else
            Me.cmdAllIn1.Enabled = False
        End If
        Me.cmdOneOut1.Enabled = False
        If Not (Me.ListBox2.Items.Count = 0) Then
            Me.cmdAllOut1.Enabled = True
            Me.WizardControl1.NextButtonEnabled = True
        Else
            Me.cmdAllOut1.Enabled = False
            Me.WizardControl1.NextButtonEnabled = False
        End If
    End Sub
    ''' <summary>
    ''' Collections and flags are created before InitializeComponent while m_bInit is True, so
    ''' TextChanged events raised as the designer sets control text return early. bolStrikeDXF
    ''' starts True so the path button can enable Next for non-DXF formats.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_pRasterLayerCollection = New Collection
        m_pFeatureLayerCollection = New Collection

        m_bInit = True

        m_pLayerQueryDefs = New Microsoft.VisualBasic.Collection
        m_pDXFTemplete = New clsDXFTemplete

        bolExpDXF = False

        bolStrikeDXF = True

        '--------------2008-12-17-------------
        InitializeComponent()

    End Sub

    ''初始化窗体
    Public Function InitForm(ByVal pmap As ESRI.ArcGIS.Carto.IMap) As Boolean
        ' InitForm binds the map, shows its coordinate system and units, lists visible layers and
        ' loads the region names; it must be called before the wizard is used because it creates
        ' the two region collections the Next handler clears. Returns False after a message on any
        ' exception.
        Try

            Dim i As Long
            Dim lLayerCount As Long
            Dim pLayer As ESRI.ArcGIS.Carto.ILayer
            Dim pSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
            Dim pExEnv As ESRI.ArcGIS.Geometry.IEnvelope
            Dim dUnits As ESRI.ArcGIS.esriSystem.esriUnits
            m_pMap = pmap
            ' Every clip geometry and writer call later uses this reference, so the output is in
            ' the map's coordinate system.
            m_pSpatialReference = m_pMap.SpatialReference
            m_bInit = True

            '==============================================================================================
            ''-- 1、 遍历当前地图，得到所有图层名称序列放入当前的 Listbox 中
            For i = 0 To m_pMap.LayerCount - 1
                ''1.1 在界面中获得图层序列
                pLayer = m_pMap.Layer(i)
                ''1.2 如果当前图层是有效的图层集合将进行如下操作
                If pLayer.Visible = True Then
                    ' Hidden layers are not offered; GetSelectedLayer later maps the chosen names
                    ' back to layers by name.
                    ListBox1.Items.Add(pLayer.Name)
                End If
            Next i

            ' Created here rather than in the constructor, so the Next handler and pickupData
            ' depend on InitForm having run.
            m_ClipgeometryCollection = New Microsoft.VisualBasic.Collection
            m_SelectXZQHCollection = New Microsoft.VisualBasic.Collection
            ' Next stays off until at least one region is checked.
            WizardControl1.NextButtonEnabled = False

            '－－显示坐标系统
            Me.Label4.Text = m_pMap.SpatialReference.Name
            ''-- 2、 计算当前地图的地图单位并显示在 Label16 中
            dUnits = m_pMap.MapUnits
            ' Shows the map units as text; esriYards and unlisted units leave Label16 unchanged.
            Select Case dUnits
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriUnknownUnits
                    Me.Label16.Text = "单位：未知单位"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriCentimeters
                    Me.Label16.Text = "单位：厘米"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriDecimalDegrees
                    Me.Label16.Text = "单位：度"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriDecimeters
                    Me.Label16.Text = "单位：分米"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriFeet 'use for US Foot
                    Me.Label16.Text = "单位：英尺"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriInches
                    Me.Label16.Text = "单位：英寸"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriKilometers
                    Me.Label16.Text = "单位：公里"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriMeters
                    Me.Label16.Text = "单位：米"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriMiles 'use for US Miles
                    Me.Label16.Text = "单位：英里"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriMillimeters
                    Me.Label16.Text = "单位：未知单位"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriPoints 'use for points
                    Me.Label16.Text = "单位：点"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriYards
                Case Else
            End Select

            ' Fills the region list while m_bInit is still True.
            initXZQHList()


            ' Cleared here only when no exception occurred; after a failure m_bInit stays True
            ' until step 0 clears it, so the TextChanged handlers keep returning early.
            m_bInit = False
            Return True
        Catch ex As Exception
            MsgBox("在创建窗口对象的过程中出现错误。错误原因：" & ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "错误")
            Return False
        End Try
    End Function
#Region "---按选择进行导入 Click连接--------"
    ''' <summary>
    ''' Enables the single move-in button only while something is selected in ListBox1.
    ''' </summary>
    Private Sub ListBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.Click
        If Not (Me.ListBox1.SelectedIndices.Count = 0) Then
            Me.cmdOneIn1.Enabled = True
        Else
            Me.cmdOneIn1.Enabled = False
        End If
    End Sub
#End Region
#Region "---按选择返回 Click连接--------"
    ''' <summary>
    ''' Same rule for the single move-out button and ListBox2.
    ''' </summary>
    Private Sub ListBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.Click
        If Not (Me.ListBox2.SelectedIndices.Count = 0) Then
            Me.cmdOneOut1.Enabled = True
        Else
            Me.cmdOneOut1.Enabled = False
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Moves the double-clicked item to ListBox2 and updates the buttons as the move-in button
    ''' does; a negative SelectedIndex does nothing.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        If Me.ListBox1.SelectedIndex < 0 Then
            Exit Sub
        End If
        Me.ListBox2.Items.Add(Me.ListBox1.Items.Item(ListBox1.SelectedIndex))
        Me.ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
        If Not (Me.ListBox1.Items.Count = 0) Then
            Me.cmdAllIn1.Enabled = True
        Else
            Me.cmdAllIn1.Enabled = False
        End If
        Me.cmdOneIn1.Enabled = False

        If Not (Me.ListBox2.Items.Count = 0) Then
            Me.cmdAllOut1.Enabled = True
            Me.WizardControl1.NextButtonEnabled = True
        Else
            Me.cmdAllOut1.Enabled = False
            Me.WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens an attribute query editor for the double-clicked layer and stores its where clause in
    ''' m_pLayerQueryDefs, which holds at most one clsFeatureClassQueryDef per layer name. An
    ''' existing entry is edited in place; a new one is added only when the dialog returns True, so
    ''' cancelling leaves no empty entry.
    ''' </summary>
    Private Sub ListBox2_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.DoubleClick
        Try
            If Me.ListBox2.SelectedIndex < 0 Then
                Exit Sub
            End If
            Dim bIsAdd As Boolean = False
            Dim pFeatureLayerClipDef As clsFeatureClassQueryDef
            Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass

            pFeatureLayerClipDef = mdComm.GetLayerQueryDefByLayerName(m_pLayerQueryDefs, Me.ListBox2.SelectedItem)
            If pFeatureLayerClipDef Is Nothing Then
                pFeatureLayerClipDef = New clsFeatureClassQueryDef
                pFeatureLayerClipDef.m_LayerName = Me.ListBox2.SelectedItem
                bIsAdd = True
            End If
            ' The query page needs the layer's feature class as its table; when none is found for
            ' the name, a message is shown and nothing is stored.
            pFeatureClass = mdComm.GetFeatureClassByLayerName(m_pMap, Me.ListBox2.SelectedItem)
            If pFeatureClass Is Nothing Then
                MsgBox("没有找到该选择条目的要素类。", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "错误")
                Exit Sub
            End If
            Dim pQueryPropertySheet As ESRI.ArcGIS.Framework.IComPropertySheet = New ESRI.ArcGIS.Framework.ComPropertySheetClass
            ' The set carries the objects the property sheet edits; EditProperties shows the modal
            ' sheet and returns True when the user accepts.
            Dim pSet As ESRI.ArcGIS.esriSystem.ISet = New ESRI.ArcGIS.esriSystem.SetClass
            pQueryPropertySheet.Title = "定义查询条件"
            pQueryPropertySheet.HideHelpButton = True
            pQueryPropertySheet.HideApplyButton = True
            pSet.Add(pFeatureClass)
            pQueryPropertySheet.AddCategoryID(New ESRI.ArcGIS.esriSystem.UIDClass)
            Dim pQueryPropertyPage As ESRI.ArcGIS.GeoDatabaseUI.IQueryPropertyPage
            pQueryPropertyPage = New ESRI.ArcGIS.GeoDatabaseUI.QueryPropertyPageClass
            pQueryPropertyPage.Table = pFeatureClass
            Dim pComPropertyPage As ESRI.ArcGIS.Framework.IComPropertyPage = pQueryPropertyPage
            pComPropertyPage.Title = "定义过滤条件"
            pQueryPropertySheet.AddPage(pComPropertyPage)
            If pQueryPropertySheet.EditProperties(pSet, 0) = True Then
                ' Replaces any earlier clause for this layer; PickupByOneClipGeometry looks it up
                ' by layer name and passes it to the writer of each format, using an empty clause
                ' when no entry exists.
                pFeatureLayerClipDef.m_WhereClause = pQueryPropertyPage.QueryFilter.WhereClause
                If bIsAdd Then
                    m_pLayerQueryDefs.Add(pFeatureLayerClipDef)
                End If
            End If
        Catch ex As Exception
            MsgBox("定义查询条件时出现错误没有找到该选择条目的要素类。" & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "错误")
        End Try
    End Sub
    ''从输出的映射对象中选择所要输出的图层
    Private Function GetSelectedLayer() As Boolean
        ' GetSelectedLayer empties both layer collections, refills them from the names in ListBox2
        ' and sets the two Has flags; when a raster is present it also suggests a cell size in
        ' txtXStep and a format in ComboBox1. Returns True when it completes.
        Dim i As Integer
        Dim j As Integer
        Dim lRasterCount As Integer
        Dim pLayer As ESRI.ArcGIS.Carto.ILayer
        Dim pCom1 As Object
        ''首先将m_pFeatureLayerclll集合中的内容清空
        For pCom1 = 1 To Me.m_pRasterLayerCollection.Count
            Me.m_pRasterLayerCollection.Remove(1)
        Next
        For pCom1 = 1 To Me.m_pFeatureLayerCollection.Count
            Me.m_pFeatureLayerCollection.Remove(1)
        Next
        lRasterCount = 0
        Me.m_bHasRaster = False
        Me.m_bHasFeatureLayer = False

        '' 得到实际图层，加入到 m_pFeatureLayerCollection 和 m_pRasterLayerCollection 中
        For i = 0 To Me.ListBox2.Items.Count - 1
            ' Names are matched against the map's top-level layers in ListBox2 order; the first
            ' layer with the name wins, and layers that are neither feature nor raster layers are
            ' skipped.
            For j = 0 To Me.m_pMap.LayerCount - 1
                pLayer = m_pMap.Layer(j)
                If pLayer.Name = Me.ListBox2.Items(i) Then
                    If TypeOf pLayer Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                        Me.m_bHasFeatureLayer = True
                        Me.m_pFeatureLayerCollection.Add(pLayer)
                    ElseIf TypeOf pLayer Is ESRI.ArcGIS.Carto.IRasterLayer Then
                        Me.m_bHasRaster = True
                        lRasterCount = lRasterCount + 1
                        Me.m_pRasterLayerCollection.Add(pLayer)
                    End If
                    Exit For
                End If
            Next
        Next i

        '--填充raster图层的值。
        If Me.m_bHasRaster Then
            Dim XStep As Double
            Dim Ystep As Double
            Dim pRasterProps As ESRI.ArcGIS.DataSourcesRaster.IRasterProps
            Dim pRasterLayer As ESRI.ArcGIS.Carto.ILayer
            Dim pRasterBand As ESRI.ArcGIS.DataSourcesRaster.IRasterBand
            Dim pRasterBandCollection As ESRI.ArcGIS.DataSourcesRaster.IRasterBandCollection
            Dim pRasterImageLayer As ESRI.ArcGIS.Carto.IRasterLayer

            ' Only the first raster layer sets the suggested cell size, even when several rasters
            ' were chosen.
            pRasterLayer = Me.m_pRasterLayerCollection.Item(1)
            pRasterImageLayer = pRasterLayer
            pRasterBandCollection = pRasterImageLayer.Raster
            pRasterBand = pRasterBandCollection.Item(0)
            pRasterProps = pRasterBand
            ' The props from GetDefaultRasterProps replace the band props read above and feed the
            ' cell-size calculation.
            pRasterProps = mdlRasterPickup.GetDefaultRasterProps(pRasterImageLayer)

            '-=-----2008-2-19 ：当原始数据的坐标系与输出设定的坐标系不一致时取最大像素----
            If Utilities.IsEqual(pRasterProps.SpatialReference, Me.m_pSpatialReference) Then
                ' Raster and map share a spatial reference: the cell size is extent over pixels,
                ' e.g. 1000 units across 500 columns gives 2.
                XStep = (pRasterProps.Extent.XMax - pRasterProps.Extent.XMin) / pRasterProps.Width
                Ystep = (pRasterProps.Extent.YMax - pRasterProps.Extent.YMin) / pRasterProps.Height
            Else
                ' Otherwise the raster's props are given the map's reference first, so the size is
                ' measured in map units.
                pRasterProps = pRasterImageLayer.Raster
                pRasterProps.SpatialReference = Me.m_pSpatialReference
                XStep = (pRasterProps.Extent.XMax - pRasterProps.Extent.XMin) / pRasterProps.Width
                Ystep = (pRasterProps.Extent.YMax - pRasterProps.Extent.YMin) / pRasterProps.Height
            End If

            '-=============================================
            Me.txtXStep.Text = Format((XStep + Ystep) / 2#, "#######0.0#########")
            ' txtXStep, set just above, averages the X and Y sizes (2 and 4 give 3, shown as 3.0);
            ' index 1 is a default that the pixel-type mapping below overrides.
            ComboBox1.SelectedIndex = 1
            Dim iPixelType As Integer
            iPixelType = m_pPixelType
            ' Index 0 means TIFF and index 1 GRID in PickupByOneClipGeometry.
            Select Case iPixelType
                Case 0
                    ComboBox1.SelectedIndex = 0
                Case 3
                    ComboBox1.SelectedIndex = 0
                Case 6
                    ComboBox1.SelectedIndex = 0
                Case 8
                    ComboBox1.SelectedIndex = 1
                Case 9
                    ComboBox1.SelectedIndex = 1
                Case 10
                    ComboBox1.SelectedIndex = 1
                Case Else
                    ComboBox1.SelectedIndex = 1
            End Select
        End If
        '
        Return True
    End Function
#Region "---按shp文件导出提示-------"
    ''' <summary>
    ''' Only updates the prompt; optSHP_Click sets the rest of the state.
    ''' </summary>
    Private Sub optSHP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSHP.CheckedChanged
        If optSHP.Checked = True Then
            Label9.Text = "输入要输出文件的路径名称："
        End If
    End Sub
#End Region
#Region "----按个人空间数据库导出提示-------"
    Private Sub optMDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMDB.CheckedChanged
        If optMDB.Checked = True Then
            Label9.Text = "输入要输出文件名称："
        End If
    End Sub
#End Region
#Region "----按选择文件型空间导出提示--------"
    Private Sub optFileGDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileGDB.CheckedChanged
        If optFileGDB.Checked = True Then
            Label9.Text = "输入要输出文件型空间数据库名称："
        End If
    End Sub
#End Region
#Region "----获得平面四边形的函数-----"
    ''' <summary>
    ''' Builds a closed five-point ring from the envelope corners in lower-left, upper-left,
    ''' upper-right, lower-right order; (0,0)-(10,5) gives (0,0),(0,5),(10,5),(10,0),(0,0).
    ''' </summary>
    Private Function GetPolygon(ByVal pEn As ESRI.ArcGIS.Geometry.IEnvelope) As ESRI.ArcGIS.Geometry.IPolygon
        Dim pExt As ESRI.ArcGIS.Geometry.IPointCollection = New ESRI.ArcGIS.Geometry.PolygonClass
        pExt.AddPoint(pEn.LowerLeft)
        pExt.AddPoint(pEn.UpperLeft)
        pExt.AddPoint(pEn.UpperRight)
        pExt.AddPoint(pEn.LowerRight)
        pExt.AddPoint(pEn.LowerLeft)
        '
        Return pExt
    End Function
#End Region
#Region "数据处理"
    ''' <summary>
    ''' pickupData checks the update project name when needed, builds the clip polygon or polygons
    ''' from the typed rectangle or the checked regions, runs PickupByOneClipGeometry for each,
    ''' reports the elapsed time, offers to save lstReport and closes the form with DialogResult OK.
    ''' Any exception before the log step shows a message and keeps the form open.
    ''' </summary>
    Private Sub pickupData()
        Try
            Dim startTime As Date = Now()
            Dim endTime As Date

            ' optOut chooses the template DXF writer; the flag is read later inside
            ' PickupByOneClipGeometry.
            If optOut.Checked Then

                bolExpDXF = True
            Else

                bolExpDXF = False
            End If

            Dim i, iSelectCount As Long
            Dim bVariant As Boolean
            Dim pGeometry As ESRI.ArcGIS.Geometry.IGeometry
            Dim pTopologicalOperator As ESRI.ArcGIS.Geometry.ITopologicalOperator
            Dim sMsg As String
            Dim pClipGeometry As ESRI.ArcGIS.Geometry.IPolygon
            Dim strPk As String
            Dim rs As ADODB.Recordset

            Dim m_IphuEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
            Dim m_bScale As Boolean
            Dim buffer As ESRI.ArcGIS.Geometry.IPolygon


            pClipGeometry = Nothing

            ' m_bScale decides the buffer distance in both multi-region branches; 0 is used when
            ' the box is unchecked.
            If Me.chkScale.Checked Then
                m_bScale = True
            Else
                m_bScale = False
            End If

            ' In update mode the project name must be non-blank and not yet used in
            ' tbUpdateFeatures; the global name is assigned before the check.
            If OptionUpdate.Checked Then
                g_FeatureUpdateProjectName = Trim(Me.tbUpdateProjectName.Text)
                If g_FeatureUpdateProjectName = "" Then
                    System.Windows.Forms.MessageBox.Show("请输入更新工程名称", "提示", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                    Exit Sub
                End If
                '==================================
                rs = New ADODB.Recordset
                Dim cmdName As New ADODB.Command
                cmdName.ActiveConnection = gDBConnect
                ' The name is sent as a parameter, so quotes in it need no escaping.
                cmdName.CommandText = "select objectid from tbUpdateFeatures where ProjectName = ?"
                cmdName.Parameters.Append(cmdName.CreateParameter("ProjectName", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, g_FeatureUpdateProjectName))
                ' A static cursor is opened so RecordCount reports the real number of rows; any
                ' row with the name stops the export.
                rs.Open(cmdName, , ADODB.CursorTypeEnum.adOpenStatic)
                If rs Is Nothing Then
                    MsgBox("系统出现错误，错误原因：得不到RS对象。", MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "错误信息")
                    rs.Close()
                    rs = Nothing
                    Exit Sub
                End If

                If rs.RecordCount >= 1 Then
                    MsgBox("已经存在相同名称的要素工程名称，请输入一个不同的要素工程名称。", MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "错误信息")
                    rs.Close()
                    rs = Nothing
                    Exit Sub
                End If
                rs.Close()
                rs = Nothing
            End If

            strPk = ""
            bVariant = True

            ' Rectangle path, used when m_ClipgeometryCollection is Nothing: the typed bounds are
            ' widened by txtScale on every side, e.g. XMin 100 and XMax 200 with 10 become 90 and
            ' 210, then turned into a polygon.
            If m_ClipgeometryCollection Is Nothing Then

                m_IphuEnvelope = New ESRI.ArcGIS.Geometry.EnvelopeClass
                m_IphuEnvelope.SpatialReference = m_pSpatialReference
                m_IphuEnvelope.PutCoords(CDbl(Me.txtXMin.Text) - CDbl(Me.txtScale.Text), CDbl(Me.txtYMin.Text) - CDbl(Me.txtScale.Text), CDbl(Me.txtXMax.Text) + CDbl(Me.txtScale.Text), CDbl(Me.txtYMax.Text) + CDbl(Me.txtScale.Text))
                pClipGeometry = GetPolygon(m_IphuEnvelope)
                pClipGeometry.SpatialReference = m_pSpatialReference
                ' With chkScale checked the rectangle polygon is also buffered by the same
                ' distance.
                If Me.chkScale.Checked Then
                    If Me.txtScale.Text <> "" And IsNumeric(Me.txtScale.Text) Then
                        Dim pClipGeometry1 As ESRI.ArcGIS.Geometry.IPolygon
                        pClipGeometry1 = New ESRI.ArcGIS.Geometry.PolygonClass
                        pTopologicalOperator = pClipGeometry
                        ' Buffer returns a new polygon, which replaces the empty one created just
                        ' above.
                        pClipGeometry1 = pTopologicalOperator.Buffer(CDbl(Me.txtScale.Text))
                        pClipGeometry = pClipGeometry1
                    Else
                        ' OK continues without a buffer, Cancel abandons the export before
                        ' anything is written.
                        sMsg = MsgBox("输入外扩范围错误，要取消外扩输出请点击确定；要重新输入，请点击取消！", MsgBoxStyle.Information Or MsgBoxStyle.OkCancel, "错误！")
                        If sMsg = MsgBoxResult.Cancel Then
                            Exit Sub
                        End If
                    End If
                End If

                Me.ProgressBar1.Value = 0
                Me.ProgressBar1.Step = 1
                Me.ProgressBar1.Minimum = 0
                ' Each layer advances the bar by one inside PickupByOneClipGeometry, so the
                ' maximum is the number of chosen feature and raster layers.
                Me.ProgressBar1.Maximum = m_pFeatureLayerCollection.Count + Me.m_pRasterLayerCollection.Count

                strPk = TextBox1.Text

                PickupByOneClipGeometry(pClipGeometry, strPk)


            Else
                '如果当前只有一个图层或只选择一个图层
                If m_ClipgeometryCollection.Count = 1 Then

                    ' One region: it is used directly or after buffering, and the output goes to
                    ' the single path in TextBox1.
                    Me.lbMainMessage.Text = "总的进度：    正在进行行政区划名为：" & m_SelectXZQHCollection.Item(1) & " 裁切工作..."
                    Me.lbMainMessage.Refresh()
                    pGeometry = m_ClipgeometryCollection.Item(1)
                    If chkScale.Checked Then
                        If Me.txtScale.Text <> "" And IsNumeric(Me.txtScale.Text) Then

                            Dim pClipGeometry1 As ESRI.ArcGIS.Geometry.IPolygon
                            pClipGeometry1 = New ESRI.ArcGIS.Geometry.PolygonClass
                            '如果要做buffer的话，buffered就是缓冲区后的裁切对象
                            pTopologicalOperator = pGeometry
                            pClipGeometry1 = pTopologicalOperator.Buffer(CDbl(Me.txtScale.Text))
                            pClipGeometry = pClipGeometry1
                        Else
                            sMsg = MsgBox("输入外扩范围错误，要取消外扩输出请点击确定；要重新输入，请点击取消！", MsgBoxStyle.Information Or MsgBoxStyle.OkCancel, "错误！")
                            If sMsg = MsgBoxResult.Cancel Then
                                Exit Sub
                            End If
                            ' After OK on the bad-distance prompt the unbuffered region is used.
                            pClipGeometry = pGeometry
                        End If
                    Else
                        pClipGeometry = pGeometry
                    End If

                    Me.ProgressBar1.Value = 0
                    Me.ProgressBar1.Step = 1
                    Me.ProgressBar1.Minimum = 0
                    Me.ProgressBar1.Maximum = m_pFeatureLayerCollection.Count + Me.m_pRasterLayerCollection.Count

                    strPk = Me.TextBox1.Text

                    PickupByOneClipGeometry(pClipGeometry, strPk)

                Else
                    ''裁切对象多个。
                    ''如果输出到一个则需要将所有的裁切对象合并成一个多边形。
                    ''
                    If Me.chbFeatureUnion.Checked Then
                        ' Merged output: each region is buffered and unioned into one polygon, so
                        ' regions A, B and C become the union of (A union B) with C, and one
                        ' export runs.
                        Me.lbMainMessage.Text = "总的进度：    正在进行裁切对象的合并..."
                        Me.lbMainMessage.Refresh()
                        For iSelectCount = 1 To m_ClipgeometryCollection.Count
                            pTopologicalOperator = m_ClipgeometryCollection.Item(iSelectCount)
                            ' Each region is buffered by txtScale before the union when chkScale is
                            ' checked, else by 0, which leaves the outlines as they are. A
                            ' non-numeric value with the box checked makes CDbl throw, and the outer
                            ' Catch reports it.
                            buffer = pTopologicalOperator.Buffer(If(m_bScale, CDbl(Me.txtScale.Text), 0))
                            ' The first buffered region seeds the union; each later one is added
                            ' to the running result.
                            If Not (pClipGeometry Is Nothing) Then
                                pTopologicalOperator = pClipGeometry
                                pClipGeometry = pTopologicalOperator.Union(buffer)
                            Else
                                pClipGeometry = buffer
                            End If
                        Next
                        Me.ProgressBar1.Value = 0
                        Me.ProgressBar1.Step = 1
                        Me.ProgressBar1.Minimum = 0
                        Me.ProgressBar1.Maximum = m_pFeatureLayerCollection.Count + Me.m_pRasterLayerCollection.Count
                        Me.lbMainMessage.Text = "总的进度：    开始进行数据的裁切..."
                        Me.lbMainMessage.Refresh()
                        strPk = Trim(TextBox1.Text)

                        PickupByOneClipGeometry(pClipGeometry, strPk)
                    Else
                        ''2008-07-16修改，避免当选择输出到不同图层时仍然合并到一个图层的问题--此处为选择输出到不同图层的逻辑
                        Me.ProgressBar1.Value = 0
                        Me.ProgressBar1.Step = 1
                        Me.ProgressBar1.Minimum = 0
                        ' Separate outputs run one export per region, so the bar covers every
                        ' layer once per region: 3 feature and 1 raster layer over 4 regions give
                        ' 16.
                        Me.ProgressBar1.Maximum = m_pFeatureLayerCollection.Count * Me.m_ClipgeometryCollection.Count + Me.m_pRasterLayerCollection.Count * Me.m_ClipgeometryCollection.Count

                        For iSelectCount = 1 To m_ClipgeometryCollection.Count
                            lbMainMessage.Text = "总的进度：    正在进行行政区划名为 " & CStr(Me.m_SelectXZQHCollection.Item(iSelectCount)) & " 数据提取..."
                            lbMainMessage.Refresh()
                            pGeometry = m_ClipgeometryCollection.Item(iSelectCount)
                            pTopologicalOperator = pGeometry
                            pClipGeometry = pTopologicalOperator.Buffer(If(m_bScale, CDbl(Me.txtScale.Text), 0))

                            ' Each region gets its own target inside the folder in TextBox1:
                            ' region A becomes A for shapefiles and A.mdb, A.gdb or A.dxf for the
                            ' other formats.
                            If optSHP.Checked Then
                                strPk = TextBox1.Text + "\" & Me.m_SelectXZQHCollection.Item(iSelectCount)
                            ElseIf optMDB.Checked Then
                                strPk = TextBox1.Text + "\" & Me.m_SelectXZQHCollection.Item(iSelectCount) & ".mdb"
                            ElseIf optFileGDB.Checked Then
                                strPk = TextBox1.Text + "\" & Me.m_SelectXZQHCollection.Item(iSelectCount) & ".gdb"
                            ElseIf optFileDXF.Checked Then
                                strPk = TextBox1.Text + "\" & Me.m_SelectXZQHCollection.Item(iSelectCount) & ".dxf"
                            End If

                            ' The region name is also passed so raster outputs get it as a suffix.
                            PickupByOneClipGeometry(pClipGeometry, strPk, Me.m_SelectXZQHCollection.Item(iSelectCount))
                        Next
                    End If
                End If
            End If

            '数据转换完成
            endTime = Now()
            Dim lCount
            ' Elapsed whole seconds between the start of pickupData and the end of the last
            ' export.
            lCount = DateDiff(DateInterval.Second, startTime, endTime)

            MsgBox("数据转换完成。共花费时间：" & lCount & " 秒。    请按确定保存转换日志", MsgBoxStyle.Information, "信息")
            ' The log step has its own handler so a failure while saving still lets the form close
            ' with DialogResult OK.
            Try
                Me.SaveFileDialog1.Title = "请输入要输出的日志文件名"
                Me.SaveFileDialog1.Filter = "文本文件(*.txt)|*.txt"
                Me.SaveFileDialog1.FileName = ""

                If Me.SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Dim fileWriter As System.IO.StreamWriter
                    ' Overwrites the chosen file and writes one line per lstReport entry.
                    fileWriter = My.Computer.FileSystem.OpenTextFileWriter(Me.SaveFileDialog1.FileName, False)
                    For i = 0 To lstReport.Items.Count - 1
                        fileWriter.WriteLine(lstReport.Items.Item(i))
                    Next
                    fileWriter.Close()

                End If

            Catch exc As Exception
                MsgBox("运行程序时出现错误。错误原因：" & exc.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "错误")
            End Try

            ' Reached whether or not a log file was saved.
            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "错误")
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Exports every chosen layer clipped to one polygon into sDatasetPathName by the format picked
    ''' on the output page: feature layers first, then rasters. A failed layer sets the result to
    ''' False and the loop goes on; an exception adds a line to lstReport and returns False,
    ''' skipping the remaining layers. ss, when non-empty, is appended to raster names.
    ''' </summary>
    Private Function PickupByOneClipGeometry(ByVal pClipPolygon As ESRI.ArcGIS.Geometry.IPolygon, ByVal sDatasetPathName As String, Optional ByVal ss As String = "") As Boolean '裁切功能


        Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pRasterLayer As ESRI.ArcGIS.Carto.IRasterLayer
        Dim strFCName As String
        Dim i As Integer
        Dim lIndex As Long
        Dim pDataSet As ESRI.ArcGIS.Geodatabase.IDataset
        Dim ret As Boolean

        Dim oPickupSHP As clsPickupSHP
        Dim oPickupMDB As clsPickupMDB
        Dim oPickupFGDB As clsPickupFGDB
        Dim oPickupDXF As clsPickupDXF
        Dim Wks As ESRI.ArcGIS.Geodatabase.IWorkspace  ' Workspace 
        Dim wksFact As ESRI.ArcGIS.Geodatabase.IScratchWorkspaceFactory  'Workspace factory
        Dim sPath As String
        Dim tPickupDXF As clsPickupDXF
        Dim pPath As String
        Dim Wks1 As ESRI.ArcGIS.Geodatabase.IWorkspace  ' Workspace 
        Dim wksFact1 As ESRI.ArcGIS.Geodatabase.IScratchWorkspaceFactory  'Workspace factory

        Dim pRasterDataSet As ESRI.ArcGIS.Geodatabase.IRasterDataset
        Dim sFormat As String

        Dim pFeatureLayerClipDef As clsFeatureClassQueryDef
        Dim sWhereClause As String


        Try
            pEnv = pClipPolygon.Envelope

            '===============================
            If Me.m_bHasFeatureLayer Then

                ' Shapefile output: sDatasetPathName is the folder, and a new clsPickupSHP is
                ' created for each layer.
                If Me.optSHP.Checked = True Then '此为文件型

                    '----文件型数据库-----
                    For i = 1 To m_pFeatureLayerCollection.Count


                        pFeatureLayer = m_pFeatureLayerCollection.Item(i)

                        Me.ProgressBar1.Value = Me.ProgressBar1.Value + 1
                        Me.lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        Me.ProgressBar1.Refresh()
                        Me.lbMainMessage.Refresh()

                        ''-----添加对过滤条件的处理
                        pFeatureLayerClipDef = mdComm.GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                        ' A layer without a stored query definition is exported with an empty
                        ' where clause.
                        If pFeatureLayerClipDef Is Nothing Then
                            sWhereClause = ""
                        Else
                            sWhereClause = pFeatureLayerClipDef.m_WhereClause
                        End If

                        pDataSet = pFeatureLayer
                        strFCName = pDataSet.BrowseName
                        ' The output name is the part after the first dot of the dataset's browse
                        ' name: a.Roads becomes Roads, and a name without a dot is kept whole
                        ' because InStr returns 0.
                        lIndex = InStr(1, strFCName, ".")

                        strFCName = Mid(strFCName, CInt(lIndex + 1))

                        oPickupSHP = New clsPickupSHP
                        ' Passes the map's spatial reference as output reference, the update flag
                        ' and the report and progress controls, and returns whether the layer was
                        ' written.
                        ret = oPickupSHP.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, strFCName, pClipPolygon, sWhereClause, m_pSpatialReference, OptionUpdate.Checked, Me.lstReport, Me.lbLayerMessage, Me.ProgressBar2, 0)
                        If Not (ret) Then
                            PickupByOneClipGeometry = False
                        End If

                    Next i

                ElseIf Me.optMDB.Checked Then
                    ' One clsPickupMDB serves every layer of this call.
                    oPickupMDB = New clsPickupMDB
                    For i = 1 To m_pFeatureLayerCollection.Count



                        pFeatureLayer = m_pFeatureLayerCollection.Item(i)
                        Me.ProgressBar1.Value = Me.ProgressBar1.Value + 1
                        Me.lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        Me.ProgressBar1.Refresh()
                        Me.lbMainMessage.Refresh()

                        ''-----添加对过滤条件的处理
                        pFeatureLayerClipDef = mdComm.GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                        If pFeatureLayerClipDef Is Nothing Then
                            sWhereClause = ""
                        Else
                            sWhereClause = pFeatureLayerClipDef.m_WhereClause
                        End If

                        pDataSet = pFeatureLayer
                        strFCName = pDataSet.BrowseName
                        lIndex = InStr(1, strFCName, ".")

                        strFCName = Mid(strFCName, CInt(lIndex + 1))

                        ret = oPickupMDB.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, strFCName, pClipPolygon, sWhereClause, m_pSpatialReference, OptionUpdate.Checked, Me.lstReport, Me.lbLayerMessage, Me.ProgressBar2, 0)

                        If Not (ret) Then
                            PickupByOneClipGeometry = False
                        End If
                        pFeatureLayer = Nothing
                    Next i
                    oPickupMDB = Nothing

                ElseIf Me.optFileGDB.Checked Then

                    For i = 1 To m_pFeatureLayerCollection.Count
                        pFeatureLayer = m_pFeatureLayerCollection.Item(i)

                        Me.ProgressBar1.Value = Me.ProgressBar1.Value + 1
                        Me.lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                        Me.ProgressBar1.Refresh()
                        Me.lbMainMessage.Refresh()

                        ''-----添加对过滤条件的处理
                        pFeatureLayerClipDef = mdComm.GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                        If pFeatureLayerClipDef Is Nothing Then
                            sWhereClause = ""
                        Else
                            sWhereClause = pFeatureLayerClipDef.m_WhereClause
                        End If

                        pDataSet = pFeatureLayer
                        strFCName = pDataSet.BrowseName
                        lIndex = InStr(1, strFCName, ".")

                        strFCName = Mid(strFCName, CInt(lIndex + 1))

                        ' File geodatabase output creates a writer per layer, as the shapefile
                        ' branch does.
                        oPickupFGDB = New clsPickupFGDB
                        ret = oPickupFGDB.ClipInFC2OutFC(pFeatureLayer, sDatasetPathName, strFCName, pClipPolygon, sWhereClause, m_pSpatialReference, OptionUpdate.Checked, Me.lstReport, Me.lbLayerMessage, Me.ProgressBar2, 0)
                        If Not (ret) Then
                            PickupByOneClipGeometry = False
                        End If
                    Next i
                    ''-----------2007-12-06----------
                ElseIf Me.optFileDXF.Checked Then
                    ' Non-template DXF: the layers are first written to a scratch workspace, then
                    ' mpCDistConvert converts it to the target file. Maximum is raised by one for
                    ' that conversion step, and the bar is filled once it ends.
                    If bolExpDXF = False Then
                        ' ScratchWorkspaceFactory creates a temporary workspace whose path is
                        ' handed to both the writer and the converter.
                        wksFact = New ESRI.ArcGIS.DataSourcesGDB.ScratchWorkspaceFactoryClass
                        Wks = wksFact.CreateNewScratchWorkspace() '生成一个临时工作空间
                        sPath = Wks.PathName
                        ProgressBar1.Maximum = ProgressBar1.Maximum + 1

                        oPickupDXF = New clsPickupDXF
                        oPickupDXF.m_pLayerQueryDefs = Me.m_pLayerQueryDefs
                        oPickupDXF.m_pMap = Me.m_pMap
                        oPickupDXF.m_pPolygon = pClipPolygon


                        ' The DXF writers take the whole layer collection in one call and write
                        ' into a scratch workspace. The conversion below then turns that workspace
                        ' into the target file.
                        oPickupDXF.Write2DXFEx(m_pFeatureLayerCollection, pClipPolygon, m_pSpatialReference, sPath, lstReport, lbLayerMessage, lbMainMessage, ProgressBar1, ProgressBar2)
                        ' ~~~加入DXF转换的Code Begin~~ 
                        mpCDistConvert.StrMDB = sPath
                        ' The converter reads the scratch workspace and writes sDatasetPathName;
                        ' its result decides success for the DXF output.
                        mpCDistConvert.StrFile = sDatasetPathName

                        ret = mpCDistConvert.ConvertMdb2Dwg(lbMainMessage, ProgressBar2)
                        ProgressBar1.Value = ProgressBar1.Maximum

                        If Not (ret) Then
                            PickupByOneClipGeometry = False
                        End If
                        ' ~~~加入DXF转换的Code End~~ 
                        wksFact = Nothing
                        Wks = Nothing
                    Else
                        '向模板文件写数据
                        wksFact1 = New ESRI.ArcGIS.DataSourcesGDB.ScratchWorkspaceFactoryClass
                        ' Template DXF: the writer gets the template object and the scale and code
                        ' from FrmStrikeCondition, fills this scratch workspace, and
                        ' Utilities.writeDXF builds the file from it using the template path
                        ' sDXFpath.
                        Wks1 = wksFact1.CreateNewScratchWorkspace() '生成一个临时工作空间
                        pPath = Wks1.PathName

                        tPickupDXF = New clsPickupDXF
                        tPickupDXF.m_pLayerQueryDefs = Me.m_pLayerQueryDefs
                        tPickupDXF.m_pMap = Me.m_pMap
                        tPickupDXF.m_pPolygon = pClipPolygon
                        tPickupDXF.m_pDXFTemplete = m_pDXFTemplete

                        tPickupDXF.sScale = sScale
                        tPickupDXF.sCodeName = sCode

                        tPickupDXF.Write2DXF(m_pFeatureLayerCollection, pClipPolygon, m_pSpatialReference, pPath, lstReport, lbLayerMessage, lbMainMessage, ProgressBar1, ProgressBar2, Wks1)

                        ret = Utilities.writeDXF(Wks1, sDXFpath, sDatasetPathName, lbMainMessage, ProgressBar1, lbLayerMessage, ProgressBar2)

                        If Not (ret) Then
                            PickupByOneClipGeometry = False
                        End If

                    End If
                End If
            End If

            ' Rasters are clipped after the vector branch, whatever the vector format.
            For i = 1 To m_pRasterLayerCollection.Count

                pRasterLayer = m_pRasterLayerCollection.Item(i)
                Try
                    ' ProgressBar.Value above Maximum throws, so the step is wrapped and any
                    ' overflow is ignored.
                    Me.ProgressBar1.Value = Me.ProgressBar1.Value + 1
                Catch ex As Exception : End Try
                Me.ProgressBar1.Refresh()

                sFormat = ""

                ' Raster names drop the extension and anything up to the first dot: dem.tif gives
                ' dem and a.b.tif gives b; with ss set to A they become dem_A and b_A.
                strFCName = System.IO.Path.GetFileNameWithoutExtension(pRasterLayer.Name)
                lIndex = InStr(1, strFCName, ".")
                strFCName = Mid(strFCName, CInt(lIndex + 1))

                If Not (ss = "") Then
                    strFCName = strFCName + "_" + ss
                End If

                ' ComboBox1 picks the format and extension: index 0 is TIFF with .tif, 1 is GRID
                ' with no extension, 2 is IMAGINE Image with .img; another index leaves sFormat
                ' empty and the bare name.
                Select Case Me.ComboBox1.SelectedIndex
                    Case 0
                        sFormat = "TIFF"
                        strFCName = txtImageFileName.Text + "\" + strFCName + ".tif"
                    Case 1
                        strFCName = txtImageFileName.Text + "\" + strFCName
                        sFormat = "GRID"
                    Case 2
                        strFCName = txtImageFileName.Text + "\" + strFCName + ".img"
                        sFormat = "IMAGINE Image"
                End Select

                ' txtXStep supplies the output cell size in map units; a non-numeric value makes
                ' CDbl throw and lands in the Catch below.
                pRasterDataSet = mdlRasterPickup.ClipRaster(pRasterLayer, pClipPolygon, strFCName, sFormat, CDbl(txtXStep.Text), Me.m_pSpatialReference, Me.lstReport)

                ' A Nothing dataset marks this raster as failed; the loop still moves on to the
                ' next one.
                If Not (pRasterDataSet Is Nothing) Then

                Else
                    PickupByOneClipGeometry = False
                End If
            Next i

        Catch ex As Exception
            ' The exception text is added to lstReport, so it appears in the saved log.
            Me.lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            Return False
        End Try
    End Function

#Region "---------------选择按钮事件-----------------------"
    ''' <summary>
    ''' Chooses the export target for the selected format: a folder for shapefiles, and for MDB, GDB
    ''' and DXF a folder when several regions are exported separately (pickupData appends each
    ''' region's file name) or a single file otherwise.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ''从输出文件选择-所选择的条目中选择要输出的文件
        If optSHP.Checked Then
            FolderBrowserDialog1.Description = "请选择要保存的SHP所在的目录。"
            If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Me.TextBox1.Text = FolderBrowserDialog1.SelectedPath
            End If
            '
        ElseIf optMDB.Checked Then
            If m_ClipgeometryCollection Is Nothing Then
                SaveFileDialog1.Title = "请选择要保存的个人空间数据库（MDB）名"
                SaveFileDialog1.Filter = "个人空间数据库（MDB）文件(*.mdb)|*.mdb"
                If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Me.TextBox1.Text = SaveFileDialog1.FileName
                End If
            Else
                If m_ClipgeometryCollection.Count > 1 Then
                    If Me.chbFeatureUnion.Checked = False Then
                        FolderBrowserDialog1.Description = "请选择要保存的个人空间数据库所在的目录。"
                        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            Me.TextBox1.Text = FolderBrowserDialog1.SelectedPath
                        End If
                    Else
                        SaveFileDialog1.Title = "请选择要保存的个人空间数据库（MDB）名"
                        SaveFileDialog1.Filter = "个人空间数据库（MDB）文件(*.mdb)|*.mdb"
                        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            Me.TextBox1.Text = SaveFileDialog1.FileName
                        End If
                    End If
                Else
                    SaveFileDialog1.Title = "请选择要保存的个人空间数据库（MDB）名"
                    SaveFileDialog1.Filter = "个人空间数据库（MDB）文件(*.mdb)|*.mdb"
                    If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        Me.TextBox1.Text = SaveFileDialog1.FileName
                    End If
                End If

            End If
            '
        ElseIf optFileGDB.Checked Then
            If m_ClipgeometryCollection Is Nothing Then
                SaveFileDialog1.Title = "请选择要保存的文件型个人空间数据库名"
                SaveFileDialog1.Filter = "文件型个人空间数据库文件(*.gdb)|*.gdb"
                If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Me.TextBox1.Text = SaveFileDialog1.FileName
                End If
            Else
                If m_ClipgeometryCollection.Count > 1 Then
                    If Me.chbFeatureUnion.Checked = False Then
                        FolderBrowserDialog1.Description = "请选择要保存的个人空间数据库所在的目录。"
                        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            Me.TextBox1.Text = FolderBrowserDialog1.SelectedPath
                        End If
                    Else
                        SaveFileDialog1.Title = "请选择要保存的文件型个人空间数据库名"
                        SaveFileDialog1.Filter = "文件型个人空间数据库文件(*.gdb)|*.gdb"
                        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            Me.TextBox1.Text = SaveFileDialog1.FileName
                        End If
                    End If
                Else
                    SaveFileDialog1.Title = "请选择要保存的文件型个人空间数据库名"
                    SaveFileDialog1.Filter = "文件型个人空间数据库文件(*.gdb)|*.gdb"
                    If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        Me.TextBox1.Text = SaveFileDialog1.FileName
                    End If
                End If

            End If
        ElseIf optFileDXF.Checked Then
            If m_ClipgeometryCollection Is Nothing Then
                SaveFileDialog1.Title = "请选择要保存的DXF文件名"
                SaveFileDialog1.Filter = "DXF文件(*.dxf)|*.dxf"
                If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Me.TextBox1.Text = SaveFileDialog1.FileName
                End If
            Else
                ''有可能含有多个裁切多边形，此时应该考虑做如下的处理
                If m_ClipgeometryCollection.Count > 1 Then
                    If Me.chbFeatureUnion.Checked = False Then
                        FolderBrowserDialog1.Description = "请选择要保存的DXF文件所在的目录。"
                        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            Me.TextBox1.Text = FolderBrowserDialog1.SelectedPath
                        End If
                    Else
                        SaveFileDialog1.Title = "请选择要保存的DXF文件名"
                        SaveFileDialog1.Filter = "DXF文件(*.dxf)|*.dxf"
                        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            Me.TextBox1.Text = SaveFileDialog1.FileName
                        End If
                    End If
                Else
                    SaveFileDialog1.Title = "请选择要保存的DXF文件名"
                    SaveFileDialog1.Filter = "DXF文件(*.dxf)|*.dxf"
                    If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        Me.TextBox1.Text = SaveFileDialog1.FileName
                    End If
                End If
            End If
        End If

        '-------------2008-03-17--------------
        If Trim(TextBox1.Text) = "" Then
            ' A blank path disables Next; a non-blank one enables it only when bolStrikeDXF is
            ' True, so DXF output also needs its settings dialog to have succeeded.
            Me.WizardControl1.NextButtonEnabled = False
        Else
            If bolStrikeDXF Then
                Me.WizardControl1.NextButtonEnabled = True
            End If
        End If

    End Sub


    ''' <summary>
    ''' Folder for raster outputs; PickupByOneClipGeometry joins raster names onto it. Next follows
    ''' whether the box is blank.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        FolderBrowserDialog1.Description = "请选择要保存的图像的目录名。"
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtImageFileName.Text = FolderBrowserDialog1.SelectedPath
        End If
        If Trim(txtImageFileName.Text) = "" Then
            WizardControl1.NextButtonEnabled = False
        Else
            WizardControl1.NextButtonEnabled = True
        End If
    End Sub
#End Region


#End Region

    ''' <summary>
    ''' Revalidates the typed extent: all four boxes must be numeric with max strictly above min,
    ''' e.g. XMin 10 and XMax 10 disable Next; then a checked chkScale needs a numeric txtScale.
    ''' </summary>
    Private Sub txtXMin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtXMin.TextChanged
        If m_bInit = True Then Exit Sub
        If IsNumeric(Me.txtXMax.Text) And IsNumeric(Me.txtXMin.Text) And IsNumeric(Me.txtYMax.Text) And IsNumeric(Me.txtYMin.Text) Then
            If CDbl(Me.txtXMax.Text) <= CDbl(Me.txtXMin.Text) Or CDbl(Me.txtYMax.Text) <= CDbl(Me.txtYMin.Text) Then
                WizardControl1.NextButtonEnabled = False
            Else
                If Me.chkScale.Checked And IsNumeric(Me.txtScale.Text) Then
                    WizardControl1.NextButtonEnabled = True
                Else

                    If Me.chkScale.Checked = False Then
                        WizardControl1.NextButtonEnabled = True
                    Else
                        WizardControl1.NextButtonEnabled = False
                    End If

                End If
            End If
        Else
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same check as txtXMin_TextChanged, run when the X maximum changes.
    ''' </summary>
    Private Sub txtXMax_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtXMax.TextChanged
        If m_bInit = True Then Exit Sub
        If IsNumeric(Me.txtXMax.Text) And IsNumeric(Me.txtXMin.Text) And IsNumeric(Me.txtYMax.Text) And IsNumeric(Me.txtYMin.Text) Then
            If CDbl(Me.txtXMax.Text) <= CDbl(Me.txtXMin.Text) Or CDbl(Me.txtYMax.Text) <= CDbl(Me.txtYMin.Text) Then
                WizardControl1.NextButtonEnabled = False
            Else
                If Me.chkScale.Checked And IsNumeric(Me.txtScale.Text) Then
                    WizardControl1.NextButtonEnabled = True
                Else

                    If Me.chkScale.Checked = False Then
                        WizardControl1.NextButtonEnabled = True
                    Else
                        WizardControl1.NextButtonEnabled = False
                    End If

                End If
            End If
        Else
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same check, run when the Y minimum changes.
    ''' </summary>
    Private Sub txtYMin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYMin.TextChanged
        If m_bInit = True Then Exit Sub
        If IsNumeric(Me.txtXMax.Text) And IsNumeric(Me.txtXMin.Text) And IsNumeric(Me.txtYMax.Text) And IsNumeric(Me.txtYMin.Text) Then
            If CDbl(Me.txtXMax.Text) <= CDbl(Me.txtXMin.Text) Or CDbl(Me.txtYMax.Text) <= CDbl(Me.txtYMin.Text) Then
                WizardControl1.NextButtonEnabled = False
            Else
                If Me.chkScale.Checked And IsNumeric(Me.txtScale.Text) Then
                    WizardControl1.NextButtonEnabled = True
                Else

                    If Me.chkScale.Checked = False Then
                        WizardControl1.NextButtonEnabled = True
                    Else
                        WizardControl1.NextButtonEnabled = False
                    End If

                End If
            End If
        Else
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same check, run when the Y maximum changes.
    ''' </summary>
    Private Sub txtYMax_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYMax.TextChanged
        If m_bInit = True Then Exit Sub
        If IsNumeric(Me.txtXMax.Text) And IsNumeric(Me.txtXMin.Text) And IsNumeric(Me.txtYMax.Text) And IsNumeric(Me.txtYMin.Text) Then
            If CDbl(Me.txtXMax.Text) <= CDbl(Me.txtXMin.Text) Or CDbl(Me.txtYMax.Text) <= CDbl(Me.txtYMin.Text) Then
                WizardControl1.NextButtonEnabled = False
            Else
                If Me.chkScale.Checked And IsNumeric(Me.txtScale.Text) Then
                    WizardControl1.NextButtonEnabled = True
                Else

                    If Me.chkScale.Checked = False Then
                        WizardControl1.NextButtonEnabled = True
                    Else
                        WizardControl1.NextButtonEnabled = False
                    End If

                End If
            End If
        Else
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Only the buffer box is judged here: Next is enabled when chkScale is unchecked or txtScale
    ''' is numeric.
    ''' </summary>
    Private Sub txtScale_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtScale.TextChanged
        If m_bInit = True Then Exit Sub
        If Me.chkScale.Checked And IsNumeric(Me.txtScale.Text) Then
            WizardControl1.NextButtonEnabled = True
            Exit Sub
        End If

        If Me.chkScale.Checked = False Then
            WizardControl1.NextButtonEnabled = True
            Exit Sub
        End If

        WizardControl1.NextButtonEnabled = False


    End Sub

    ''' <summary>
    ''' Enables Next when at least one region is checked, using the same first-checked scan as the
    ''' step 0 branch.
    ''' </summary>
    Private Sub CheckedListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckedListBox1.SelectedIndexChanged
        Dim i As Long
        Dim bIsSelect As Boolean

        i = 0
        bIsSelect = False
        Do
            If CheckedListBox1.GetItemChecked(i) Then
                bIsSelect = True
                Exit Do
            End If
            i = i + 1
            If i = CheckedListBox1.Items.Count Then Exit Do
        Loop
        If Not bIsSelect Then
            WizardControl1.NextButtonEnabled = False
        Else
            WizardControl1.NextButtonEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Checks or clears every region at once, then sets Next by the same scan; with an empty list
    ''' GetItemChecked(0) throws and the empty Catch leaves Next as it was.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        Dim i As Long
        Dim bIsSelect As Boolean

        Try
            For i = 0 To CheckedListBox1.Items.Count - 1
                CheckedListBox1.SetItemChecked(i, CheckBox2.Checked)

            Next

            i = 0
            bIsSelect = False
            Do
                If CheckedListBox1.GetItemChecked(i) Then
                    bIsSelect = True
                    Exit Do
                End If
                i = i + 1
                If i = CheckedListBox1.Items.Count Then Exit Do
            Loop
            If Not bIsSelect Then
                WizardControl1.NextButtonEnabled = False
            Else
                WizardControl1.NextButtonEnabled = True
            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Shared by both radio buttons: the project name box and its label are enabled only when
    ''' OptionOutput is not checked.
    ''' </summary>
    Private Sub OptionOutput_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptionOutput.CheckedChanged, OptionUpdate.CheckedChanged
        Label11.Enabled = (Not OptionOutput.Checked)
        tbUpdateProjectName.Enabled = (Not OptionOutput.Checked)
    End Sub

    ''' <summary>
    ''' Shapefile output allows plain export only, so update mode is switched off along with the DXF
    ''' settings group.
    ''' </summary>
    Private Sub optSHP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSHP.Click
        Label9.Text = "输入要输出文件的路径名称："
        OptionOutput.Checked = True
        OptionUpdate.Enabled = False
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        bolStrikeDXF = True


    End Sub

    ''' <summary>
    ''' DXF output needs a settings dialog first: Next is disabled and bolStrikeDXF cleared until
    ''' optOut_Click or optCut_Click succeeds.
    ''' </summary>
    Private Sub optFileDXF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileDXF.Click
        Label9.Text = "输入要输出文件名或路径名称："
        OptionOutput.Checked = True
        OptionUpdate.Enabled = False
        GBoxDXF.Enabled = True
        WizardControl1.NextButtonEnabled = False
        bolStrikeDXF = False


    End Sub

    ''' <summary>
    ''' Unlike the other format handlers, MDB does not force OptionOutput, so an update choice made
    ''' earlier stays in effect.
    ''' </summary>
    Private Sub optMDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMDB.Click
        Label9.Text = "输入要输出文件名或路径名称："
        OptionUpdate.Enabled = True
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        bolStrikeDXF = True

    End Sub

    ''' <summary>
    ''' File geodatabase resets to plain output but still lets the user switch to update mode.
    ''' </summary>
    Private Sub optFileGDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileGDB.Click
        Label9.Text = "输入要输出文件型空间数据库的路径名称："
        OptionOutput.Checked = True
        OptionUpdate.Enabled = True
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        bolStrikeDXF = True

    End Sub

    ''' <summary>
    ''' Shows FrmStrikeCondition; on a negative result the option is unchecked and Next disabled,
    ''' else its path, scale and code are kept for the template writer and Next is enabled once an
    ''' output path exists.
    ''' </summary>
    Private Sub optOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOut.Click
        Dim frm As FrmStrikeCondition = New FrmStrikeCondition
        frm.ShowDialog()
        If Not frm.diaglogResult Then
            optOut.Checked = False
            bolStrikeDXF = False
            WizardControl1.NextButtonEnabled = False
        Else
            sDXFpath = frm.sDXFPath
            sScale = frm.sScale
            sCode = frm.sCode
            bolStrikeDXF = True

            If Not TextBox1.Text = "" Then
                WizardControl1.NextButtonEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Accepts the converter only when it exists and has a template (StrModal), a table name and
    ''' both extension objects set; a missing template or missing extension settings show a message,
    ''' and any exception counts as invalid.
    ''' </summary>
    Private Function bCheckValid() As Boolean
        Try
            If mpCDistConvert Is Nothing Then
                Return False
            ElseIf String.IsNullOrEmpty(mpCDistConvert.StrModal) Then
                MsgBox("dwg模板文件未设置!", vbInformation, "提示")
                Return False
            ElseIf String.IsNullOrEmpty(mpCDistConvert.m_strTable) Or mpCDistConvert.m_ipExtend Is Nothing Or mpCDistConvert.m_ipTable Is Nothing Then
                MsgBox("扩展属性MDB未设置或设置不正确!", MsgBoxStyle.Information, "提示")
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub frmXZQHObjectClip_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Disables Next, then runs frmConvertSetting on a new CDistConvert. Cancel unchecks optCut;
    ''' otherwise the dialog's DistConvertObject replaces the field and must pass bCheckValid before
    ''' bolStrikeDXF is set and Next enabled, which also needs a non-empty TextBox1. Exceptions are
    ''' swallowed with Next still disabled.
    ''' </summary>
    Private Sub optCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCut.Click
        Try
            Me.WizardControl1.NextButtonEnabled = False

            Dim frmY As frmConvertSetting = New frmConvertSetting
            mpCDistConvert = New CDistConvert
            frmY.InitForm(mpCDistConvert)
            frmY.ShowDialog(Me)
            If frmY.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
                Me.optCut.Checked = False
                bolStrikeDXF = False
                Me.WizardControl1.NextButtonEnabled = False
                Exit Sub
            End If

            mpCDistConvert = frmY.DistConvertObject

            If Not bCheckValid() Then
                Me.optCut.Checked = False
                bolStrikeDXF = False
                WizardControl1.NextButtonEnabled = False
            Else

                bolStrikeDXF = True
                If Not String.IsNullOrEmpty(TextBox1.Text) Then

                    WizardControl1.NextButtonEnabled = True

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

End Class
