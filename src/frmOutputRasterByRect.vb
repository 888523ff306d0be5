' Exports the map's active view, cut to a rectangle typed in map coordinates, as a BMP, GIF, JPEG,
' PNG or TIFF image at a chosen resolution. The IMap constructor supplies the map and its view,
' and Load fills the four coordinate boxes from the view's current extent. The save dialog records
' a filter index that both picks the exporter class and decides which colour depths the combo box
' lists. OK_Button_Click validates the text, writes the rectangle into the shared envelope m_pEnv
' and calls ExportFile, which reports failure through m_ExportFailed instead of throwing.
Imports GISServices.ConstString
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms


Public Class frmOutputRasterByRect
    Private m_pActiveView As ESRI.ArcGIS.Carto.IActiveView
    ''' <summary>
    ''' Rectangle to export. It is created in each constructor and overwritten by PutCoords on every
    ''' OK click, and ExportFile reads it both for the pixel size and as the world-file extent.
    ''' </summary>
    Private m_pEnv As ESRI.ArcGIS.Geometry.IEnvelope
    ''' <summary>
    ''' Save-dialog filter position, 1 to 5 in the order BMP, GIF, JPEG, PNG, TIFF. It stays 0 until
    ''' a file is chosen in Button6_Click.
    ''' </summary>
    Dim m_FilterIndex As Long
    Private m_pMap As ESRI.ArcGIS.Carto.IMap

    Public m_strPath As String
    ''' <summary>
    ''' Set in ExportFile's Catch, which shows its own message and swallows the exception, so the OK
    ''' handler can avoid reporting success and closing.
    ''' </summary>
    Private m_ExportFailed As Boolean

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If (Trim(TextBox1.Text)) = "" Then
            MsgBox("请先输入要输出的文件名！", MsgBoxStyle.Information, "错误")
            Exit Sub
        End If
        Try
            If (((Trim(txtXMin.Text)) = "") Or ((Trim(txtYMin.Text)) = "") Or ((Trim(txtXMax.Text)) = "") Or ((Trim(txtYMax.Text)) = "")) Then
                MessageBox.Show("请输入坐标范围！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' IsNumber checks only which characters appear, so text such as "1-2" passes here and
            ' then fails in CDbl, landing in the Catch below.
            If IsNumber(txtXMin.Text) = False Or IsNumber(txtYMin.Text) = False Or IsNumber(txtXMax.Text) = False Or IsNumber(txtYMax.Text) = False Then
                MsgBox("输入值不是数字,请重新输入", MsgBoxStyle.Information, "提示")
                Exit Sub
            End If

            ' t1 to t4 are set by the TextChanged handlers and stored as Double, so fractions are
            ' kept in this comparison. Equal minimum and maximum pass the check.
            If t1 > t3 Or t2 > t4 Then
                MsgBox("最小最比最大值大，请重新输入", MsgBoxStyle.Information, "错误")
                Exit Sub
            End If
            ' The spatial reference is set before the coordinates so the envelope is in the map's
            ' own system, matching the extent later passed to Output and to the world file.
            Me.m_pEnv.SpatialReference = Me.m_pMap.SpatialReference
            Me.m_pEnv.PutCoords(CDbl(txtXMin.Text), CDbl(txtYMin.Text), CDbl(txtXMax.Text), CDbl(txtYMax.Text))
            Me.Cursor = Cursors.WaitCursor

            ' Reset before each attempt because the form stays open after a failed export, and a
            ' later click must not inherit the old failure.
            m_ExportFailed = False
            Me.ExportFile(Trim(TextBox1.Text))
            Me.Cursor = Cursors.Default
            If m_ExportFailed Then Exit Sub

            Me.DialogResult = DialogResult.OK
            MessageBox.Show("操作完成！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()

        Catch ex As Exception
            MsgBox("出现错误。错误原因：" & ex.Message, MsgBoxStyle.Information, "错误！")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        SaveFileDialog1.Title = "请输入要输出文件名"
        SaveFileDialog1.FileName = ""
        ' The order of these five filters defines the m_FilterIndex values that ExportFile and
        ' TextBox1_TextChanged switch on.
        SaveFileDialog1.Filter = "BMP文件(*.BMP)|*.BMP|GIF文件(*.GIF)|*.GIF|JPEG文件(*.JPEG)|*.JPEG|PNG文件(*.PNG)|*.PNG|TIFF文件(*.TIFF)|*.TIFF"

        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Stored before TextBox1.Text is assigned, because that assignment raises
            ' TextBox1_TextChanged, which builds the colour list from m_FilterIndex.
            m_FilterIndex = SaveFileDialog1.FilterIndex
            Me.TextBox1.Text = SaveFileDialog1.FileName
            m_strPath = Me.TextBox1.Text
            If (m_FilterIndex = 1) Or (m_FilterIndex = 2) Or (m_FilterIndex = 3) Or (m_FilterIndex = 4) Or (m_FilterIndex = 5) Then
                ComboBox1.Enabled = True
            Else
                ComboBox1.Enabled = False
            End If
        End If

    End Sub
    
    Private Sub frmDataExoprt_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Assigning the coordinate boxes fires their TextChanged handlers, which gives t1 to t4
        ' their first values.
        ComboBox1.Text = "24位真彩色"

        txtXMin.Text = ss(m_pActiveView.Extent.Envelope.XMin)
        txtXMax.Text = ss(m_pActiveView.Extent.Envelope.XMax)
        txtYMin.Text = ss(m_pActiveView.Extent.Envelope.YMin)
        txtYMax.Text = ss(m_pActiveView.Extent.Envelope.YMax)
    End Sub
    ''' <summary>
    ''' Formats to two decimals with the culture's group separators. For example, 123456.789 becomes
    ''' "123,456.79" under a comma-grouping culture, and IsNumber accepts the comma and period this
    ''' produces.
    ''' </summary>
    Private Function ss(ByVal s As String) As String
        Return FormatNumber(s, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
    End Function
    Private Sub ExportFile(ByVal FileName As String)
        Try
            Dim pExport As ESRI.ArcGIS.Output.IExport = Nothing
            ' Each case matches a filter position in Button6_Click. An index outside 1 to 5 leaves
            ' pExport as Nothing.
            Select Case m_FilterIndex
                Case 1
                    pExport = New ExportBMP
                Case 2
                    pExport = New ExportGIF
                Case 3
                    pExport = New ExportJPEG
                Case 4
                    pExport = New ExportPNG
                Case 5
                    pExport = New ExportTIFF
            End Select

            Dim pROSettings As ESRI.ArcGIS.Display.IOutputRasterSettings
            Dim rect As ESRI.ArcGIS.Display.tagRECT
            rect.left = 0
            ' Width and height are measured at screen scale. With 2 map units per screen pixel, an
            ' envelope 300 units wide gives a right edge of 150.
            rect.right = CInt(ConvertRWToPixels(Me.m_pEnv.Width))
            rect.top = 0
            rect.bottom = CInt(ConvertRWToPixels(Me.m_pEnv.Height))

            pExport.ExportFileName = FileName
            Dim curResolution As Integer
            Dim CustomResolution As Integer
            curResolution = 96
            ' CLng throws on non-numeric text, and the Catch below turns that into a failed
            ' export. The Long result is then narrowed to Integer.
            CustomResolution = CLng(TextBox2.Text)
            pExport.Resolution = CustomResolution

            ' Only one branch runs. An IExportImage exporter takes its colour depth from the combo
            ' text, and the resample ratio is set only for an exporter that is not one. Text
            ' matching none of the five labels leaves the exporter's default image type.
            If TypeOf pExport Is IExportImage Then
                Dim pImageExporter As IExportImage
                pImageExporter = pExport
                If ComboBox1.Text = "黑白二值图（1位蒙版色）" Then
                    pImageExporter.ImageType = ESRI.ArcGIS.Output.esriExportImageType.esriExportImageType1BitMonochromeMask
                ElseIf ComboBox1.Text = "黑白二值图（1位阈值）" Then
                    pImageExporter.ImageType = ESRI.ArcGIS.Output.esriExportImageType.esriExportImageType1BitMonochromeThreshold
                ElseIf ComboBox1.Text = "8位灰度" Then
                    pImageExporter.ImageType = ESRI.ArcGIS.Output.esriExportImageType.esriExportImageTypeGrayscale
                ElseIf ComboBox1.Text = "8位假彩色" Then
                    pImageExporter.ImageType = ESRI.ArcGIS.Output.esriExportImageType.esriExportImageTypeIndexed
                ElseIf ComboBox1.Text = "24位真彩色" Then
                    pImageExporter.ImageType = ESRI.ArcGIS.Output.esriExportImageType.esriExportImageTypeTrueColor
                End If
            ElseIf TypeOf pExport Is IOutputRasterSettings Then
                pROSettings = pExport
                pROSettings.ResampleRatio = 1
                pROSettings = Nothing
            End If

            Dim exportRect As ESRI.ArcGIS.Display.tagRECT
            ' Screen pixels are scaled by the requested dpi over 96. At 300 dpi, the 150-pixel
            ' width becomes CInt(150 * 3.125) = 469.
            exportRect.left = CInt(rect.left * (CustomResolution / curResolution))
            exportRect.top = CInt(rect.top * (CustomResolution / curResolution))
            exportRect.right = CInt(rect.right * (CustomResolution / curResolution))
            exportRect.bottom = CInt(rect.bottom * (CustomResolution / curResolution))
            Dim env As ESRI.ArcGIS.Geometry.IEnvelope
            env = New ESRI.ArcGIS.Geometry.Envelope
            env.PutCoords(exportRect.left, exportRect.top, exportRect.right, exportRect.bottom)
            pExport.PixelBounds = env

            If TypeOf pExport Is IExportImage Then
                Dim pWFSettings As IWorldFileSettings
                pWFSettings = pExport
                ' The world file ties the image to m_pEnv, the same extent Output draws, so the
                ' georeference lines up with the pixels.
                pWFSettings.MapExtent = Me.m_pEnv
                pWFSettings.OutputWorldFile = True
            End If
            Dim printHDC As Long = pExport.StartExporting()
            Try
                m_pActiveView.Output(printHDC, CInt(CustomResolution), exportRect, Me.m_pEnv, Nothing)
            Finally
                pExport.FinishExporting()
                pExport.Cleanup()
            End Try
            pROSettings = Nothing
        Catch ex As Exception
            m_ExportFailed = True
            MsgBox("保存图象时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误！")
        End Try
    End Sub
    ''' <summary>
    ''' Map units per pixel is the visible bounds width over the device frame width. For example,
    ''' 1000 units over 500 pixels gives 2 units per pixel, so 300 units become 150 pixels. Only the
    ''' horizontal ratio is used, so it is applied to heights too.
    ''' </summary>
    Private Function ConvertRWToPixels(ByVal RWUnits As Double) As Double
        Dim activeView As ESRI.ArcGIS.Display.IDisplayTransformation
        activeView = Me.m_pActiveView.ScreenDisplay.DisplayTransformation
        Dim pDeviceRect As ESRI.ArcGIS.Display.tagRECT
        pDeviceRect = activeView.DeviceFrame
        Dim pixelExtent As Long
        pixelExtent = pDeviceRect.right - pDeviceRect.left

        Dim pMapBounds As ESRI.ArcGIS.Geometry.IEnvelope
        pMapBounds = activeView.VisibleBounds
        Dim mapWidth As Double
        mapWidth = pMapBounds.Width()

        Dim rwPerPixel As Double
        rwPerPixel = mapWidth / pixelExtent

        Dim numberOfPixels As Double
        numberOfPixels = RWUnits / rwPerPixel
        Return numberOfPixels
    End Function

    Public Sub New()

        ' 此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        m_pEnv = New Envelope
    End Sub
    ''' <summary>
    ''' Only this overload sets m_pMap and m_pActiveView, which Load, OK_Button_Click and ExportFile
    ''' use. The same map object is used through IActiveView.
    ''' </summary>
    Public Sub New(ByVal pmap As IMap)

        ' 此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        m_pEnv = New Envelope
        m_pMap = pmap
        m_pActiveView = m_pMap

        ' Label3 shows the spatial reference name, or is left empty for a map without one.
        If Me.m_pMap.SpatialReference Is Nothing Then
            Me.Label3.Text = ""
        Else
            Me.Label3.Text = Me.m_pMap.SpatialReference.Name
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the colour-depth choices for m_FilterIndex on every text change. JPEG offers only
    ''' grey and true colour, and GIF lacks true colour, so its text is reset to 8-bit
    ''' pseudo-colour. With no format chosen (index 0), the list is disabled.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        If TextBox1.Text = "" Then
            ComboBox1.Enabled = False
        Else
            ComboBox1.Enabled = True
            ComboBox1.Items.Clear()
            Select Case m_FilterIndex
                Case 1 'bmp
                    Me.ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色", "24位真彩色"})
                Case 2 'gif 
                    Me.ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色"})
                    ComboBox1.Text = "8位假彩色"
                Case 3 'jpeg
                    Me.ComboBox1.Items.AddRange(New Object() {"8位灰度", "24位真彩色"})
                Case 4 'png
                    Me.ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色", "24位真彩色"})
                Case 5 'tiff
                    Me.ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色", "24位真彩色"})
                Case Else
                    ComboBox1.Enabled = False
            End Select
            ComboBox1.Update()
        End If
    End Sub

    
    ''' <summary>
    ''' Runs on every keystroke. t1 changes only when the text passes IsNumber and parses, so
    ''' otherwise it keeps the previous value that OK_Button_Click compares.
    ''' </summary>
    Private Sub txtXMin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtXMin.TextChanged
        If txtXMin.Text = "" Then
            MsgBox("输入值为空", MsgBoxStyle.Information, "提示")
        ElseIf IsNumber(txtXMin.Text) = False Then
            MsgBox("输入值不是数字,请重新输入", MsgBoxStyle.Information, "提示")
        Else
            Dim v As Double
            If Double.TryParse(txtXMin.Text, v) Then t1 = v
        End If
    End Sub
    ''' <summary>
    ''' Last parsed XMin, YMin, XMax and YMax. OK_Button_Click compares them to reject a minimum
    ''' larger than its maximum.
    ''' </summary>
    Dim t1 As Double, t2 As Double, t3 As Double, t4 As Double

    ''' <summary>
    ''' Same handling as txtXMin_TextChanged, feeding t2. The two handlers below feed t3 and t4 the
    ''' same way.
    ''' </summary>
    Private Sub txtYMin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYMin.TextChanged
        If txtYMin.Text = "" Then
            MsgBox("输入值为空", MsgBoxStyle.Information, "提示")
        ElseIf IsNumber(txtYMin.Text) = False Then
            MsgBox("输入值不是数字,请重新输入", MsgBoxStyle.Information, "提示")
        Else
            Dim v As Double
            If Double.TryParse(txtYMin.Text, v) Then t2 = v
        End If
    End Sub

    Private Sub txtXMax_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtXMax.TextChanged
        If txtXMax.Text = "" Then
            MsgBox("输入值为空", MsgBoxStyle.Information, "提示")
        ElseIf IsNumber(txtXMax.Text) = False Then
            MsgBox("输入值不是数字,请重新输入", MsgBoxStyle.Information, "提示")
        Else
            Dim v As Double
            If Double.TryParse(txtXMax.Text, v) Then t3 = v
        End If
    End Sub

    Private Sub txtYMax_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYMax.TextChanged
        If txtYMax.Text = "" Then
            MsgBox("输入值为空", MsgBoxStyle.Information, "提示")
        ElseIf IsNumber(txtYMax.Text) = False Then
            MsgBox("输入值不是数字,请重新输入", MsgBoxStyle.Information, "提示")
        Else
            Dim v As Double
            If Double.TryParse(txtYMax.Text, v) Then t4 = v
        End If
    End Sub
    ''' <summary>
    ''' Counts the characters that are digits, comma, period or minus, and returns True only when
    ''' every character is one of them. Order and repetition are not checked, so "1.2.3" passes.
    ''' </summary>
    Private Function IsNumber(ByVal str As String) As Boolean

        Dim strp, tmp As String
        Dim c As Integer

        strp = "0123456789,.-"
        c = 0
        For i As Integer = 0 To str.Length - 1
            tmp = str.Substring(i, 1)
            If strp.IndexOf(tmp) <> -1 Then
                c += 1
            End If
        Next
        If c = str.Length Then
            Return True
        Else
            Return False
        End If

    End Function
End Class
