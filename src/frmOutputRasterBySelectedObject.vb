' Exports the map once for each geometry in a collection, clipping the map to that geometry and
' writing one numbered file per geometry into a chosen folder, in one of five vector or five
' raster formats. The caller builds the form with the map and a count, then must call Init with
' the geometries before showing it, because Load closes the form when no collection is set.
' OK_Button_Click walks the geometries, sets the shared m_FilterIndex and the map's clip, and
' calls ExportFile, which sizes the output through ConvertRWToPixels. Progress and errors go to
' lstReport, which can then be saved as a text log.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.Display

Imports System.IO

Public Class frmOutputRasterBySelectedObject
    Private m_pActiveView As IActiveView
    ''' <summary>
    ''' Set in the OK loop to 1–10 from the checked radio button and read by ExportFile's Select
    ''' Case, so it must be assigned before each ExportFile call.
    ''' </summary>
    Private m_FilterIndex As Long
    Private m_pMap As IMap
    Private m_pGCS As ISpatialReference
    Public m_strPath As String
    ''' <summary>
    ''' A one-based VB Collection of geometries; the OK loop reads items 1 to m_lFeaCount, so it
    ''' needs at least that many items.
    ''' </summary>
    Private m_pGeoCol As Collection
    Dim m_pPolygon As IPolygon
    Dim m_lFeaCount As Long
    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化。

    End Sub
    ''' <summary>
    ''' The same map object is used both as IMap and, by assignment, as the IActiveView that
    ''' ExportFile draws from; lFeaCount sets the loop count and progress bar maximum.
    ''' </summary>
    Public Sub New(ByVal pmap As ESRI.ArcGIS.Carto.IMap, ByVal lFeaCount As Long)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化。
        m_pMap = pmap
        m_pActiveView = m_pMap
        m_pGCS = m_pMap.SpatialReference
        Me.Label3.Text = "当前选中对象数：" + lFeaCount.ToString
        m_lFeaCount = lFeaCount
    End Sub

    ''' <summary>
    ''' Closes at once when Init was not called before the form is shown; otherwise it defaults the
    ''' image type to 24-bit and shows the map's spatial reference name.
    ''' </summary>
    Private Sub frmDataExoprt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If m_pGeoCol Is Nothing Then

            Me.Close()
        End If
        Me.ComboBox1.Text = "24位真彩色"
        Me.Label5.Text = m_pMap.SpatialReference.Name
    End Sub

    Public Sub Init(ByVal pGeoCol As Collection)
        m_pGeoCol = pGeoCol
    End Sub

    ''' <summary>
    ''' With an empty folder box it only shows an error and leaves the form open; otherwise it
    ''' exports every geometry, offers to save the log and closes with OK.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim strFileName As String
        If Trim(TextBox1.Text) = "" Then
            MsgBox("请先输入要输出的文件名！", MsgBoxStyle.Critical, "错误")
        Else
            ' The blank entry separates this run from earlier ones in the log.
            lstReport.Items.Add("")

            Dim lFeaIndex As Long
            Dim strMapNo As String
            Dim pGeometry As IGeometry
            Dim pEnv As IEnvelope
            Dim pSpatRef As ISpatialReference
            pSpatRef = m_pMap.SpatialReference
            ProgressBar1.Visible = True
            ProgressBar1.Value = 0
            ProgressBar1.Step = 1
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = m_lFeaCount
            For lFeaIndex = 1 To m_lFeaCount
                ProgressBar1.Value = ProgressBar1.Value + 1
                ProgressBar1.Refresh()
                strMapNo = CStr(lFeaIndex)
                ' The file name is the folder plus the one-based index and an extension, for
                ' example the third geometry as PNG becomes the folder followed by \3.png.
                strFileName = Trim(TextBox1.Text) + "\" + strMapNo
                ' If no radio button is checked, the name gets no extension and m_FilterIndex
                ' keeps its earlier value (0 on the first pass); with 0, ExportFile's Select Case
                ' matches no case and the resulting error is logged there.
                If RadioButton1.Checked Then
                    strFileName = strFileName + ".ai"
                    m_FilterIndex = 1
                ElseIf RadioButton2.Checked Then
                    strFileName = strFileName + ".emf"
                    m_FilterIndex = 2
                ElseIf RadioButton3.Checked Then
                    strFileName = strFileName + ".pdf"
                    m_FilterIndex = 3
                ElseIf RadioButton4.Checked Then
                    strFileName = strFileName + ".ps"
                    m_FilterIndex = 4
                ElseIf RadioButton5.Checked Then
                    strFileName = strFileName + ".svg"
                    m_FilterIndex = 5
                ElseIf RadioButton6.Checked Then
                    strFileName = strFileName + ".bmp"
                    m_FilterIndex = 6
                ElseIf RadioButton7.Checked Then
                    strFileName = strFileName + ".gif"
                    m_FilterIndex = 7
                ElseIf RadioButton8.Checked Then
                    strFileName = strFileName + ".jpeg"
                    m_FilterIndex = 8
                ElseIf RadioButton9.Checked Then
                    strFileName = strFileName + ".png"
                    m_FilterIndex = 9
                ElseIf RadioButton10.Checked Then
                    strFileName = strFileName + ".tiff"
                    m_FilterIndex = 10
                End If
                ' lFeaIndex starts at 1, matching the one-based Collection indexing.
                pGeometry = m_pGeoCol.Item(lFeaIndex)
                pEnv = pGeometry.Envelope
                ' The envelope is projected into the map's spatial reference so the extent passed
                ' to Output and to the world file is in map units.
                pEnv.Project(pSpatRef)
                ' The clip is set only around one export and cleared afterwards, so each file
                ' shows only its own geometry; ExportFile catches its own errors, so the reset
                ' always runs.
                With CType(m_pActiveView, ESRI.ArcGIS.Carto.IMap)
                    .ClipGeometry = pGeometry
                    ExportFile(strFileName, strMapNo, pEnv)
                    .ClipGeometry = Nothing
                End With
            Next
            ProgressBar1.Visible = False
            Try
                SaveFileDialog1.Title = "请输入要输出的日志文件名"
                SaveFileDialog1.Filter = "文本文件(*.txt)|*.txt"
                SaveFileDialog1.FileName = ""
                If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Dim Writer As IO.StreamWriter
                    Writer = My.Computer.FileSystem.OpenTextFileWriter( _
                        SaveFileDialog1.FileName, False)
                    ' Writes each log entry as one line; the False argument overwrites an existing
                    ' file instead of appending.
                    For lFeaIndex = 0 To lstReport.Items.Count() - 1
                        Writer.WriteLine(lstReport.Items.Item(lFeaIndex))
                    Next
                    Writer.Close()
                End If
            Catch ex As System.Exception
                MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
            End Try
            ' The result is OK even when individual exports failed, since those failures are only
            ' recorded in the log.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If


    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Me.FolderBrowserDialog1.Description = "请选择要保存的目录。"
        If Me.FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.TextBox1.Text = Me.FolderBrowserDialog1.SelectedPath
            m_strPath = Me.TextBox1.Text
            ' The image-type list applies only to the raster formats (buttons 6–10), so it is
            ' enabled only for them.
            If RadioButton6.Checked = True Or RadioButton7.Checked = True Or RadioButton8.Checked = True Or RadioButton9.Checked = True Or RadioButton10.Checked = True Then
                ComboBox1.Enabled = True
            Else
                ComboBox1.Enabled = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds the exporter chosen by m_FilterIndex, sets its resolution, image type and pixel
    ''' bounds, draws the active view's given extent into it, and logs success or the error message
    ''' for this map number.
    ''' </summary>
    Private Sub ExportFile(ByVal FileName As String, ByVal strMapNo As String, ByVal m_pEnv As ESRI.ArcGIS.Geometry.IEnvelope)
        Dim deviceRect As tagRECT
        Dim bbox As tagRECT
        Dim hDC As Long
        Dim pResSetting As IOutputRasterSettings

        Try
            lstReport.Items.Add("==========开始保存图号为 " + strMapNo + " 的栅格数据...")

            Dim pExport As IExport
            pExport = Nothing
            Select Case m_FilterIndex
                Case 1 : pExport = New ExportAI
                Case 2 : pExport = New ExportEMF
                Case 3 : pExport = New ExportPDF
                Case 4 : pExport = New ExportPS
                Case 5 : pExport = New ExportSVG
                Case 6 : pExport = New ExportBMP
                Case 7 : pExport = New ExportGIF
                Case 8 : pExport = New ExportJPEG
                Case 9 : pExport = New ExportPNG
                Case 10 : pExport = New ExportTIFF
            End Select

            ' The device rectangle is the envelope's size in screen pixels at the current display
            ' scale.
            deviceRect.left = 0
            deviceRect.right = ConvertRWToPixels(m_pEnv.Width)
            deviceRect.top = 0
            deviceRect.bottom = ConvertRWToPixels(m_pEnv.Height)

            pExport.ExportFileName = FileName
            Dim screenRes As Integer
            screenRes = 96

            Dim userRes As Integer
            ' Non-numeric text makes CLng throw; the outer Catch logs it and this geometry is
            ' skipped.
            userRes = CLng(TextBox2.Text)

            pExport.Resolution = userRes

            ' Raster exporters take their image type from the combo text; text matching none of
            ' the five entries leaves the exporter's own default.
            If TypeOf pExport Is IExportImage Then
                Dim pExpIm As IExportImage
                pExpIm = pExport
                If ComboBox1.Text = "黑白二值图（1位蒙版色）" Then
                    pExpIm.ImageType = CType(1, esriExportImageType)
                ElseIf ComboBox1.Text = "黑白二值图（1位阈值）" Then
                    pExpIm.ImageType = CType(2, esriExportImageType)
                ElseIf ComboBox1.Text = "8位灰度" Then
                    pExpIm.ImageType = CType(7, esriExportImageType)
                ElseIf ComboBox1.Text = "8位假彩色" Then
                    pExpIm.ImageType = CType(8, esriExportImageType)
                ElseIf ComboBox1.Text = "24位真彩色" Then
                    pExpIm.ImageType = CType(24, esriExportImageType)
                End If
            ElseIf TypeOf pExport Is IOutputRasterSettings Then
                pResSetting = pExport
                pResSetting.ResampleRatio = 1
                pResSetting = Nothing
            End If

            ' Scales screen pixels to the output resolution: an envelope 480 screen pixels wide
            ' exported at 300 dpi gives 480 × 300 / 96 = 1500 pixels.
            bbox.left = deviceRect.left * (userRes / screenRes)
            bbox.top = deviceRect.top * (userRes / screenRes)
            bbox.right = deviceRect.right * (userRes / screenRes)
            bbox.bottom = deviceRect.bottom * (userRes / screenRes)

            Dim pBoundEnv As IEnvelope
            pBoundEnv = New EnvelopeClass
            pBoundEnv.PutCoords(bbox.left, bbox.top, bbox.right, bbox.bottom)
            pExport.PixelBounds = pBoundEnv

            ' Raster outputs also get a world file built from the map extent, so the image can be
            ' placed in map coordinates.
            If (TypeOf pExport Is IExportImage) Then
                Dim pImgSettings As IWorldFileSettings
                pImgSettings = CType(pExport, IWorldFileSettings)
                pImgSettings.MapExtent = m_pEnv
                pImgSettings.OutputWorldFile = True
            End If

            ' StartExporting returns the device context that Output draws into; Cleanup sits in
            ' Finally so the exporter is released even when Output or FinishExporting throws.
            hDC = pExport.StartExporting

            Try
                Call m_pActiveView.Output(hDC, userRes, bbox, m_pEnv, Nothing)

                pExport.FinishExporting()
            Finally
                pExport.Cleanup()
            End Try

            lstReport.Items.Add("          保存图号为 " + strMapNo + " 的栅格数据完成。")
            lstReport.Items.Add("")
            pResSetting = Nothing
        Catch ex As System.Exception
            lstReport.Items.Add("          保存图号为 " + strMapNo + " 的栅格数据出现错误。错误原因：" & ex.Message)
            lstReport.Items.Add("")
        End Try
    End Sub

    ''' <summary>
    ''' Converts map units to pixels using the current screen display's map units per device pixel:
    ''' with 1000 visible map units across an 800-pixel frame the ratio is 1.25, so 250 map units
    ''' become 200 pixels.
    ''' </summary>
    Private Function ConvertRWToPixels(ByVal RWUnits As Double) As Double
        Dim deviceFrame As tagRECT
        Dim displayTrans As IDisplayTransformation
        Dim deviceCount As Long
        Dim visibleBounds As IEnvelope
        Dim mapCount As Double
        Dim displayRatio As Double

        With m_pActiveView
            displayTrans = .ScreenDisplay.DisplayTransformation
            deviceFrame = displayTrans.DeviceFrame
        End With
        deviceCount = deviceFrame.right - deviceFrame.left

        With displayTrans
            visibleBounds = .VisibleBounds
        End With
        mapCount = visibleBounds.Width

        displayRatio = mapCount / deviceCount
        ConvertRWToPixels = RWUnits / displayRatio
    End Function


    ''' <summary>
    ''' CheckedChanged fires on both checking and unchecking, so the image-type list is rebuilt
    ''' whenever any raster button changes state.
    ''' </summary>
    Private Sub RadioButton7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton7.CheckedChanged, RadioButton6.CheckedChanged, RadioButton8.CheckedChanged, RadioButton9.CheckedChanged, RadioButton10.CheckedChanged
        RadioChanged()
    End Sub

    ''' <summary>
    ''' The vector formats take no image type, so the list is disabled.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click, RadioButton2.Click, RadioButton3.Click, RadioButton4.Click, RadioButton5.Click
        ComboBox1.Enabled = False
    End Sub

    Private Sub RadioButton6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton6.Click, RadioButton7.Click, RadioButton8.Click, RadioButton9.Click, RadioButton10.Click
        ComboBox1.Enabled = True
        RadioChanged()
    End Sub

    ''' <summary>
    ''' Refills the image-type list for the checked raster format: BMP, PNG and TIFF offer all five
    ''' types, GIF omits 24-bit and defaults to 8-bit false colour, JPEG offers only grey and
    ''' 24-bit; with no raster button checked the list is disabled.
    ''' </summary>
    Private Sub RadioChanged()
        ComboBox1.Items.Clear()
        If RadioButton6.Checked = True Or RadioButton9.Checked = True Or RadioButton10.Checked = True Then
            ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色", "24位真彩色"})
        ElseIf RadioButton7.Checked = True Then
            ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色"})
            ComboBox1.Text = "8位假彩色"
        ElseIf RadioButton8.Checked = True Then
            ComboBox1.Items.AddRange(New Object() {"8位灰度", "24位真彩色"})
            ComboBox1.Text = "24位真彩色"
        Else
            ComboBox1.Enabled = False
        End If
        ComboBox1.Update()
    End Sub
End Class
