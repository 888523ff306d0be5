' Exports each polygon of a user-chosen index layer as its own file, with the map clipped to that
' polygon, in one of ten vector or raster formats. Button1 loads exactly one simple polygon
' feature class, opens a cursor over all its features and lists its fields; choosing the
' map-number field enables OK. OK walks the cursor, names each file after the feature's map-number
' value, clips the map to the shape and calls ExportFile, which uses ConvertRWToPixels to size the
' output. Every step is logged in lstReport, and the log can be saved as a text file at the end.
Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.esriSystem

''' <summary>
''' 根据选择的范围裁切数据并导出为栅格文件
''' </summary>
Public Class frmOutputRasterByCustomMapNo
    ''' <summary>
    ''' The same map object as m_pMap, held through its IActiveView interface for drawing and
    ''' export.
    ''' </summary>
    Private m_pActiveView As IActiveView
    ''' <summary>
    ''' Selects the exporter in ExportFile: 1 to 5 are vector formats (AI, EMF, PDF, PS, SVG) and 6
    ''' to 10 are raster formats (BMP, GIF, JPEG, PNG, TIFF). OK_Button_Click sets it for each
    ''' feature.
    ''' </summary>
    Private m_FilterIndex As Long
    Private m_pMap As IMap
    Private m_pGCS As ISpatialReference
    Public m_strPath As String
    ''' <summary>
    ''' Set only by Button1 after the layer passes its checks. The export loop reads it forward to
    ''' the end, and the form then closes.
    ''' </summary>
    Private m_pFeatureCursor As IFeatureCursor
#Region "输出栅格数据"

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' A cursor exists only after a valid polygon layer was loaded, and TextBox1 must hold the
        ' output folder.
        If m_pFeatureCursor Is Nothing Then
            MsgBox("请先选择自定义图幅结合表！", MsgBoxStyle.Critical, "错误")
            Exit Sub
        End If
        If Trim(Me.TextBox1.Text) = "" Then
            MsgBox("请先输入要输出的文件名！", MsgBoxStyle.Critical, "错误")
            Exit Sub
        End If
        Dim strPath As String
        Dim m_pEnv As IEnvelope
        Dim ipjpj As ISpatialReference
        Dim lngFieldIndex As Long
        Dim strMapNo As String

        Me.lstReport.Items.Add("")
        ipjpj = m_pMap.SpatialReference
        Dim m_pFeature As IFeature
        ' Features whose map-number field is DBNull are logged and skipped. The cursor is still
        ' advanced before Continue, or the loop would never end.
        m_pFeature = m_pFeatureCursor.NextFeature()
        Do Until m_pFeature Is Nothing
            ' ComboBox2 is filled from this feature class's own field names, so the lookup
            ' normally finds the field.
            lngFieldIndex = m_pFeature.Fields.FindField(Me.ComboBox2.Text)
            If IsDBNull(m_pFeature.Value(lngFieldIndex)) Then
                Me.lstReport.Items.Add("==========图号字段值为空，跳过该要素。")
                Me.lstReport.Items.Add("")
                m_pFeature = m_pFeatureCursor.NextFeature
                Continue Do
            End If
            strMapNo = m_pFeature.Value(lngFieldIndex)

            ' The file name is the map-number value plus the extension of the checked format, e.g.
            ' folder "D:\out" and value "H50" with PNG give "D:\out\H50.png". If no format is
            ' checked, no extension is added and m_FilterIndex keeps its earlier value.
            strPath = Trim(Me.TextBox1.Text) & "\" & strMapNo

            If RadioButton1.Checked Then
                strPath = strPath & ".ai"
                m_FilterIndex = 1
            ElseIf RadioButton2.Checked Then
                strPath = strPath & ".emf"
                m_FilterIndex = 2
            ElseIf RadioButton3.Checked Then
                strPath = strPath & ".pdf"
                m_FilterIndex = 3
            ElseIf RadioButton4.Checked Then
                strPath = strPath & ".ps"
                m_FilterIndex = 4
            ElseIf RadioButton5.Checked Then
                strPath = strPath & ".svg"
                m_FilterIndex = 5
            ElseIf RadioButton6.Checked Then
                strPath = strPath & ".bmp"
                m_FilterIndex = 6
            ElseIf RadioButton7.Checked Then
                strPath = strPath & ".gif"
                m_FilterIndex = 7
            ElseIf RadioButton8.Checked Then
                strPath = strPath & ".jpeg"
                m_FilterIndex = 8
            ElseIf RadioButton9.Checked Then
                strPath = strPath & ".png"
                m_FilterIndex = 9
            ElseIf RadioButton10.Checked Then
                strPath = strPath & ".tiff"
                m_FilterIndex = 10
            End If
            ' The feature's envelope is projected into the map's spatial reference so it can serve
            ' as the visible extent passed to Output.
            m_pEnv = m_pFeature.Shape.Envelope
            m_pEnv.Project(ipjpj)
            Dim pmap As IMap
            pmap = m_pActiveView
            ' Clipping the map to the polygon limits the drawing to this sheet. The clip is
            ' cleared after each export so the next feature starts from an unclipped map.
            pmap.ClipGeometry = m_pFeature.Shape
            Call ExportFile(strPath, strMapNo, m_pEnv)
            pmap.ClipGeometry = Nothing
            m_pFeature = m_pFeatureCursor.NextFeature
        Loop
        Try
            SaveFileDialog1.Title = "请输入要输出的日志文件名"
            SaveFileDialog1.Filter = "文本文件(*.txt)|*.txt"
            SaveFileDialog1.FileName = ""
            ' Writes one line per lstReport item, overwriting any existing file. Cancelling the
            ' dialog skips the log but still closes the form.
            If SaveFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Dim Sw3 As System.IO.StreamWriter
                Dim i As Long
                Sw3 = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)
                For i = 0 To lstReport.Items.Count - 1
                    Sw3.WriteLine(Me.lstReport.Items(i))
                Next
                Sw3.Close()
            End If
        Catch ex As Exception
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click

        FolderBrowserDialog1.Description = "请选择要保存的目录。"
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Me.TextBox1.Text = FolderBrowserDialog1.SelectedPath
            m_strPath = Me.TextBox1.Text
            ' The colour-model combo only applies to the raster formats (BMP, GIF, JPEG, PNG,
            ' TIFF).
            If RadioButton6.Checked = True Or RadioButton7.Checked = True Or RadioButton8.Checked = True Or RadioButton9.Checked = True Or RadioButton10.Checked = True Then
                Me.ComboBox1.Enabled = True
            Else
                Me.ComboBox1.Enabled = False
            End If
        End If
    End Sub

    Private Sub frmDataExoprt_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.ComboBox1.Text = "24位真彩色"
        ' OK stays disabled until a map-number field is chosen in ComboBox2.
        Me.OK_Button.Enabled = False
    End Sub

    '将地图导出为矢量文件
    Private Sub ExportFile(ByVal FileName As String, ByVal strMapNo As String, ByVal m_pEnv As IEnvelope)
        Dim deviceRect As tagRECT      '输出窗口或分辨率（实际呈现的大小）
        Dim pixelExtent As IEnvelope
        Dim hDC As Long        '输出设备的DC句柄
        Dim m_exporter As IExport
        Dim pRasterOutputSettings As IOutputRasterSettings
        Try
            Me.lstReport.Items.Add("==========开始保存图号为 " & strMapNo & " 的栅格数据...")

            m_exporter = Nothing
            ' An unmatched index leaves m_exporter as Nothing, so the first member access throws.
            ' The Catch below logs that as a failure for this map number.
            Select Case m_FilterIndex
                Case 1
                    m_exporter = New ExportAI
                Case 2
                    m_exporter = New ExportEMF
                Case 3
                    m_exporter = New ExportPDF
                Case 4
                    m_exporter = New ExportPS
                Case 5
                    m_exporter = New ExportSVG
                Case 6
                    m_exporter = New ExportBMP
                Case 7
                    m_exporter = New ExportGIF
                Case 8
                    m_exporter = New ExportJPEG
                Case 9
                    m_exporter = New ExportPNG
                Case 10
                    m_exporter = New ExportTIFF
            End Select

            'Set up the target device  设置目标设备
            deviceRect.left = 0
            ' Map units become screen pixels at the current display scale. The Double result is
            ' rounded into tagRECT's integer fields.
            deviceRect.right = ConvertRWToPixels(m_pEnv.Width)
            deviceRect.top = 0
            deviceRect.bottom = ConvertRWToPixels(m_pEnv.Height)

            '设置输出路径
            m_exporter.ExportFileName = FileName
            Dim nNewResolution As Integer
            Dim nOldResolution As Integer
            nOldResolution = 96 '默认输出分辨率
            ' A non-numeric resolution throws here, and the Catch logs it against this map number.
            nNewResolution = CType(Me.TextBox2.Text, Long) '定制输出分辨率
            m_exporter.Resolution = nNewResolution
            'Try a cast and set as appropriate
            If TypeOf m_exporter Is IExportImage Then
                Dim pExportImage As IExportImage
                pExportImage = CType(m_exporter, IExportImage)
                '设置色彩模型
                If Me.ComboBox1.Text = ("黑白二值图（1位蒙版色）") Then
                    pExportImage.ImageType = esriExportImageType.esriExportImageType1BitMonochromeMask
                ElseIf Me.ComboBox1.Text = "黑白二值图（1位阈值）" Then
                    pExportImage.ImageType = esriExportImageType.esriExportImageType1BitMonochromeThreshold
                ElseIf Me.ComboBox1.Text = "8位灰度" Then
                    pExportImage.ImageType = esriExportImageType.esriExportImageTypeGrayscale
                ElseIf Me.ComboBox1.Text = "8位假彩色" Then
                    pExportImage.ImageType = esriExportImageType.esriExportImageTypeIndexed
                ElseIf Me.ComboBox1.Text = "24位真彩色" Then
                    pExportImage.ImageType = esriExportImageType.esriExportImageTypeTrueColor
                End If
            ElseIf TypeOf m_exporter Is IOutputRasterSettings Then
                pRasterOutputSettings = CType(m_exporter, IOutputRasterSettings)
                pRasterOutputSettings.ResampleRatio = 1
                pRasterOutputSettings = Nothing
            End If

            '计算新的分辨率下的像素边界
            Dim pix As tagRECT
            ' Pixel bounds grow with the ratio of the chosen resolution to 96. E.g. a 500-pixel
            ' screen width at 300 dpi gives 500 * 300 / 96 = 1562.5, stored as 1562.
            pix.left = deviceRect.left * (nNewResolution / nOldResolution)
            pix.top = deviceRect.top * (nNewResolution / nOldResolution)
            pix.right = deviceRect.right * (nNewResolution / nOldResolution)
            pix.bottom = deviceRect.bottom * (nNewResolution / nOldResolution)

            pixelExtent = New EnvelopeClass
            pixelExtent.PutCoords(pix.left, pix.top, pix.right, pix.bottom)

            m_exporter.PixelBounds = pixelExtent
            '输出世界文件
            If TypeOf m_exporter Is IExportImage Then
                Dim pWorldFileSettings As IWorldFileSettings
                pWorldFileSettings = CType(m_exporter, IWorldFileSettings)
                ' The world file gets the projected feature extent, so the raster is georeferenced
                ' to the sheet rather than to pixel bounds.
                pWorldFileSettings.MapExtent = m_pEnv ''set world file extent to the data source extent, not the export extent
                pWorldFileSettings.OutputWorldFile = True
            End If

            ' StartExporting must come before Output. The nested Finally blocks run
            ' FinishExporting and then Cleanup even if drawing or finishing throws.
            hDC = m_exporter.StartExporting()
            Try
                'Output the map 输出地图数据
                m_pActiveView.Output(hDC, nNewResolution, pix, m_pEnv, Nothing)
            Finally
                Try
                    m_exporter.FinishExporting()
                Finally
                    m_exporter.Cleanup()
                End Try
            End Try
            '完成
            Me.lstReport.Items.Add("          保存图号为 " & strMapNo & " 的栅格数据完成。")
            Me.lstReport.Items.Add("")
            pRasterOutputSettings = Nothing
        Catch ex As Exception
            ' A failure only logs this map number, and OK_Button_Click goes on to the next
            ' feature.
            Me.lstReport.Items.Add("          保存图号为 " & strMapNo & " 的栅格数据出现错误。错误原因：" + ex.Message)
            Me.lstReport.Items.Add("")
        End Try
    End Sub

    '将数据单位（此单位由数据投影系统的定义决定）换算为像素
    Private Function ConvertRWToPixels(ByVal RWUnits As Double) As Double
        ' Derives a units-per-pixel ratio from the current screen: visible bounds width divided by
        ' the device frame width.
        Dim activeView As IActiveView
        Dim deviceRect As tagRECT
        Dim coordMappp As IDisplayTransformation
        Dim envel As IEnvelope
        Dim mapWidthInPixels As Long
        Dim mapWidthInReal As Double
        Dim pixelReal As Double
        activeView = m_pActiveView
        coordMappp = activeView.ScreenDisplay.DisplayTransformation
        'Set up the target device  设置目标设备
        deviceRect = coordMappp.DeviceFrame
        'Calculate the output device's width in pixels
        mapWidthInPixels = deviceRect.right - deviceRect.left
        envel = coordMappp.VisibleBounds
        mapWidthInReal = envel.Width
        ' E.g. a screen 1000 pixels wide showing 2000 map units gives 2 units per pixel, so 1000
        ' units become 500 pixels. Only widths are compared, so the same ratio is used for
        ' heights.
        pixelReal = RWUnits / (mapWidthInReal / mapWidthInPixels)
        '计算输出结果相当于呈现多少个像素（系统默认96像素）
        ConvertRWToPixels = pixelReal
    End Function
#End Region
    Public Sub New()
        '此调用是由 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化。
    End Sub
    Public Sub New(ByVal pmap As IMap, ByVal pGCS As ISpatialReference)
        '此调用是由 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化。
        Me.m_pMap = pmap
        ' The map is also used as its active view. This relies on the map object implementing
        ' IActiveView.
        Me.m_pActiveView = pmap
        Me.m_pGCS = pGCS
        Me.Label5.Text = Me.m_pMap.SpatialReference.Name
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the button losing the check as well as the one gaining it, so the
    ''' combo list is rebuilt for whichever raster format ends up checked.
    ''' </summary>
    Private Sub RadioButton7_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton7.CheckedChanged, RadioButton6.CheckedChanged, RadioButton9.CheckedChanged, RadioButton8.CheckedChanged, RadioButton10.CheckedChanged
        Call RadioChanged()
    End Sub


    ''' <summary>
    ''' The vector formats take no colour model, so the combo is disabled.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.Click, RadioButton2.Click, RadioButton3.Click, RadioButton4.Click, RadioButton5.Click
        Me.ComboBox1.Enabled = False
    End Sub

    Private Sub RadioButton6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton6.Click, RadioButton7.Click, RadioButton8.Click, RadioButton9.Click, RadioButton10.Click
        Me.ComboBox1.Enabled = True
        Call RadioChanged()
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Clears the previous layer state first, so a failed or cancelled load leaves OK disabled
        ' and no cursor.
        m_pFeatureCursor = Nothing
        Me.ComboBox2.Items.Clear()
        Me.ComboBox2.Text = ""
        Me.OK_Button.Enabled = False
        Dim dl As DIST.DDP.DataLoader.IDataLoader = New DIST.DDP.DataLoader.DataLoaderClass
        If Not dl.ShowFrame Then Return
        dl.Reset()
        Dim lyr As ILayer = dl.Next
        If lyr Is Nothing Then Return
        Dim num As Integer = 0
        ' Counts the loader's layers and then rewinds it with Reset to read the first one again.
        ' More than one layer is refused.
        Do Until lyr Is Nothing
            num += 1
            lyr = dl.Next
        Loop
        If num > 1 Then
            MessageBox.Show("本操作只支持单层选择", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        dl.Reset()
        lyr = dl.Next
        Dim pFClass As IFeatureClass
        Try

            ' A layer that is not a feature layer fails the cast, and the Catch reports it.
            Dim pFLayer As IFeatureLayer = lyr

            pFClass = pFLayer.FeatureClass

            ' The layer must be a simple polygon feature class, because each feature's shape
            ' becomes a clip geometry and export extent.
            If (pFClass.FeatureType <> esriFeatureType.esriFTSimple) Or (pFClass.ShapeType <> esriGeometryType.esriGeometryPolygon) Then
                MessageBox.Show("请选择Polygon要素类！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' A Nothing filter returns every feature. The cursor is then read once by
            ' OK_Button_Click.
            m_pFeatureCursor = pFClass.Search(Nothing, False)

            '将参考图层名赋值到文本框
            Dim pDataset As IDataset

            pDataset = pFClass
            Me.TextBox3.Text = pDataset.Name

            '获取所有字段名称
            Dim fidx As Long, fcount As Long
            Dim pField As IField
            fcount = pFClass.Fields.FieldCount
            pField = Nothing
            For fidx = 0 To fcount - 1
                Me.ComboBox2.Items.Add(pFClass.Fields.Field(fidx).Name)

            Next fidx
        Catch ex As Exception
            MessageBox.Show(String.Format("获取参考面层失败：{0}", ex.Message), "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    Private Sub RadioChanged()
        Me.ComboBox1.Items.Clear()
        ' BMP, PNG and TIFF offer all five colour models and keep the current text. GIF omits true
        ' colour and defaults to 8-bit indexed. JPEG offers grayscale or true colour and defaults
        ' to true colour. The labels must match the strings tested in ExportFile.
        If Me.RadioButton6.Checked = True Or Me.RadioButton9.Checked = True Or Me.RadioButton10.Checked = True Then
            Me.ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色", "24位真彩色"})
        ElseIf Me.RadioButton7.Checked = True Then
            Me.ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色"})
            Me.ComboBox1.Text = "8位假彩色"
        ElseIf Me.RadioButton8.Checked = True Then
            Me.ComboBox1.Items.AddRange(New Object() {"8位灰度", "24位真彩色"})
            Me.ComboBox1.Text = "24位真彩色"
        Else
            Me.ComboBox1.Enabled = False
        End If
        Me.ComboBox1.Update()
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        ' Choosing any field enables OK. Which field holds the map numbers is left to the user.
        If Me.ComboBox2.Text = "" Then Exit Sub
        Me.OK_Button.Enabled = True
    End Sub
End Class
