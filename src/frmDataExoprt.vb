' Exports the map's active view, clipped to a given envelope, to a BMP, GIF, JPEG, PNG or TIFF
' image file. The constructor captures the map, view and envelope. The save dialog records the
' chosen format as a filter index. Text changes in the file box then rebuild the colour-depth
' choices for that format. OK runs ExportFile, which picks an exporter from the same filter index
' and scales the envelope's pixel size from 96 dpi to the resolution typed in TextBox2. Finally it
' renders the view into the exporter's device context.
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports SysConstant = GISServices.Common.CommonFunctions
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.Display
Imports LORSALIX.DDP.DataLoader

Public Class frmDataExoprt
    Public m_pActiveView As IActiveView
    Public m_pEnv As IEnvelope
    ''' <summary>
    ''' Set only by the save dialog (1 = BMP through 5 = TIFF, in filter order), and read by both
    ''' TextBox1_TextChanged and ExportFile.
    ''' </summary>
    Dim m_FilterIndex As Long
    Dim m_pMap As IMap
    ''' <summary>
    ''' This constructor leaves the map, view and envelope fields as Nothing, so only the other
    ''' constructor prepares the form for export.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal _mapControl As ESRI.ArcGIS.Controls.IMapControl2, ByVal pEn As IEnvelope)
        InitializeComponent()
        m_pEnv = pEn
        ' The view and envelope are kept so that ExportFile can render later, after the user has
        ' picked a file.
        m_pMap = _mapControl.ActiveView.FocusMap
        m_pActiveView = _mapControl.ActiveView

        If m_pMap.SpatialReference Is Nothing Then
            Label3.Text = ""
        Else
            Label3.Text = m_pMap.SpatialReference.Name
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Trim(TextBox1.Text) = "" Then
            MsgBox("请先输入要输出的文件名！", MsgBoxStyle.Critical, "错误")
            Exit Sub
        End If
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.ExportFile(Trim(TextBox1.Text))
        Me.Cursor = System.Windows.Forms.Cursors.Default
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        SaveFileDialog1.Title = "请输入要输出文件名"
        SaveFileDialog1.FileName = ""
        SaveFileDialog1.Filter = "BMP文件(*.BMP)|*.BMP|GIF文件(*.GIF)|*.GIF|JPEG文件(*.JPEG)|*.JPEG|PNG文件(*.PNG)|*.PNG|TIFF文件(*.TIFF)|*.TIFF"
        If SaveFileDialog1.ShowDialog = DialogResult.OK Then
            ' The index is stored before TextBox1.Text is assigned, because that assignment raises
            ' TextChanged, which reads m_FilterIndex to fill the colour-depth list.
            m_FilterIndex = SaveFileDialog1.FilterIndex
            TextBox1.Text = SaveFileDialog1.FileName
            If m_FilterIndex = 1 Or m_FilterIndex = 2 Or m_FilterIndex = 3 Or m_FilterIndex = 4 Or m_FilterIndex = 5 Then
                ComboBox1.Enabled = True
            Else
                ComboBox1.Enabled = False
            End If
        End If
    End Sub

    Private Sub frmDataExoprt_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The form opens on 24-bit true colour, matching the last ImageType branch in ExportFile.
        Me.ComboBox1.Text = "24位真彩色"
    End Sub

    Private Sub ExportFile(ByVal FileName As String)
        Try
            '创建Export对象
            Dim pExport As IExport
            Dim pOutputRasterSetting As IOutputRasterSettings
            pExport = Nothing
            Select Case m_FilterIndex
                Case 1
                    pExport = (New ExportBMP)
                Case 2
                    pExport = (New ExportGIF)
                Case 3
                    pExport = (New ExportJPEG)
                Case 4
                    pExport = (New ExportPNG)
                Case 5
                    pExport = (New ExportTIFF)
            End Select
            '设置要输出的范围(设备坐标,从像素转到设备单位)
            Dim pDevRect As tagRECT
            pDevRect.left = 0
            ' The envelope's map-unit size becomes screen pixels at the current view scale; the
            ' rectangle always starts at the origin.
            pDevRect.right = ConvertRWToPixels(m_pEnv.Width)
            pDevRect.top = 0
            pDevRect.bottom = ConvertRWToPixels(m_pEnv.Height)


            '设置输出的文件名
            pExport.ExportFileName = FileName

            '设置输出图象的分辨率
            Dim fScreenResolution As Integer
            Dim fExportResolution As Integer
            ' The screen is taken as 96 dpi, so the export/screen ratio scales the pixel
            ' rectangle. If TextBox2 is not numeric, CLng throws, and the outer Catch reports it.
            fScreenResolution = 96
            fExportResolution = CLng(TextBox2.Text)
            pExport.Resolution = fExportResolution '设置分辨率
            '判断图像类型
            If TypeOf pExport Is IExportImage Then
                Dim pExportImage As IExportImage
                pExportImage = pExport
                ' The combo text is matched exactly against the labels added in
                ' TextBox1_TextChanged; any other text leaves the exporter's default image type.
                If Me.ComboBox1.Text = "黑白二值图（1位蒙版色）" Then
                    pExportImage.ImageType = esriExportImageType.esriExportImageTypeBlackMask
                ElseIf Me.ComboBox1.Text = "黑白二值图（1位阈值）" Then
                    pExportImage.ImageType = esriExportImageType.esriExportImageTypeBlackWhite
                ElseIf Me.ComboBox1.Text = "8位灰度" Then
                    pExportImage.ImageType = esriExportImageType.esriExportImageTypeGrayScale
                ElseIf Me.ComboBox1.Text = "8位假彩色" Then
                    pExportImage.ImageType = esriExportImageType.esriExportImageTypePseudoColor
                ElseIf Me.ComboBox1.Text = "24位真彩色" Then
                    pExportImage.ImageType = esriExportImageType.esriExportImageTypeTrueColor
                End If
            ElseIf TypeOf pExport Is IOutputRasterSettings Then
                pOutputRasterSetting = pExport
                pOutputRasterSetting.ResampleRatio = 1
                pOutputRasterSetting = Nothing
            End If

            Dim pNewDevRect As tagRECT
            ' Example: a 800-pixel-wide envelope exported at 300 dpi gives right = 800 * 300 / 96
            ' = 2500 pixels.
            pNewDevRect.left = pDevRect.left * (fExportResolution / fScreenResolution)
            pNewDevRect.top = pDevRect.top * (fExportResolution / fScreenResolution)
            pNewDevRect.right = pDevRect.right * (fExportResolution / fScreenResolution)
            pNewDevRect.bottom = pDevRect.bottom * (fExportResolution / fScreenResolution)
            Dim pNewEnvelope As IEnvelope
            pNewEnvelope = New Envelope
            ' The pixel envelope takes device coordinates, so top and left stay 0 and the image
            ' size comes from right and bottom.
            pNewEnvelope.PutCoords(pNewDevRect.left, pNewDevRect.top, pNewDevRect.right, pNewDevRect.bottom)
            pExport.PixelBounds = pNewEnvelope

            If TypeOf pExport Is IExportImage Then
                Dim pWorldFile As IWorldFileSettings
                pWorldFile = pExport
                ' The world-file extent is set to the exported map envelope, but OutputWorldFile =
                ' False means no world file is written.
                pWorldFile.MapExtent = m_pEnv
                pWorldFile.OutputWorldFile = False
            End If
            Dim hDC As Long
            ' StartExporting returns the device context that ActiveView.Output draws m_pEnv into,
            ' filling pNewDevRect at the export resolution.
            hDC = pExport.StartExporting
            Try
                m_pActiveView.Output(hDC, fExportResolution, pNewDevRect, m_pEnv, Nothing)
                pExport.FinishExporting()
            Finally
                ' Cleanup sits in Finally, so the exporter is released even when Output or
                ' FinishExporting throws. The exception still reaches the outer Catch.
                pExport.Cleanup()
            End Try
            pOutputRasterSetting = Nothing
            MsgBox("操作完成", MsgBoxStyle.Information, "提示")

        Catch ex As Exception
            MsgBox("保存图象时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误！")
        End Try
    End Sub

#Region " 将当前地图尺寸(线性单位）转换为当前视图分辨率下的象素"
    ''' <summary>
    ''' Divides the visible map width by the device frame's pixel width to get map units per pixel.
    ''' For example, 5000 units over 1000 pixels gives 5, so 2000 units becomes 400 pixels.
    ''' </summary>
    Private Function ConvertRWToPixels(ByVal RWUnits As Double) As Double
        '当前视图区域的象素矩形框
        '创建一个显示变换对象
        Dim pDispTrans As IDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
        Dim pDevFrame As tagRECT = pDispTrans.DeviceFrame

        Dim pixelsNum As Long = pDevFrame.right - pDevFrame.left
        '获取视图的实际范围(map units)
        Dim pEnv As IEnvelope = pDispTrans.VisibleBounds
        '计算地图单位/象素数量
        Dim RWPixelRatio As Double = pEnv.Width / pixelsNum
        '将地图单位转换为象素数量
        Return RWUnits / RWPixelRatio
    End Function
#End Region

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.TextChanged
        ' An empty file name disables the colour-depth choice. Otherwise the list is rebuilt from
        ' scratch for the current format.
        If TextBox1.Text = "" Then
            ComboBox1.Enabled = False
        Else
            ComboBox1.Enabled = True
            ComboBox1.Items.Clear()
            Select Case m_FilterIndex
                Case 1, 4, 5
                    ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色", "24位真彩色"})
                ' GIF offers no 24-bit option, so the selection moves to 8-bit pseudo colour. This
                ' keeps the default true-colour text from matching nothing in the list.
                Case 2
                    ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色"})
                    ComboBox1.Text = "8位假彩色"
                Case 3
                    ' JPEG offers only grayscale and true colour, and true colour is selected.
                    ComboBox1.Items.AddRange(New Object() {"8位灰度", "24位真彩色"})
                    ComboBox1.Text = "24位真彩色"
                Case Else
                    ComboBox1.Enabled = False
            End Select
            Me.ComboBox1.Update()
        End If
    End Sub
End Class
