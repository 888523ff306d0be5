' A dialog that builds a list of map sheet numbers and exports the map area of each sheet to its
' own file in a chosen folder, in a vector or raster format picked by radio buttons. Entries can
' be typed in, loaded from or saved to a text file, removed or cleared. On OK, each entry is
' normalised through Utilities and clsDXTNumConvert and turned into a polygon. The map is clipped
' to that polygon while ExportFile renders the polygon's envelope, using the format code that
' OK_Button stores in m_FilterIndex just before the call. Each outcome is written as lines in
' lstReport, which can then be saved as a log.
Imports System.Collections.Generic
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Output
Public Class frmOutputRasterByMapNo

    ''' <summary>
    ''' Holds the same object as m_pMap, viewed as IActiveView; it supplies the screen
    ''' transformation and Output, and OK_Button casts it back to IMap to set the clip geometry.
    ''' </summary>
    Private m_pActiveView As IActiveView
    ''' <summary>
    ''' Format code from 1 (AI) to 10 (TIFF), in radio button order; OK_Button sets it for each
    ''' sheet and ExportFile's Select Case reads it.
    ''' </summary>
    Private m_FilterIndex As Long
    Private m_pMap As IMap
    ''' <summary>
    ''' Passed with the map's own spatial reference to GetPolygonForMapNum for every sheet.
    ''' </summary>
    Private m_pGCS As ISpatialReference
    ''' <summary>
    ''' Public copy of the output folder, set whenever a folder is chosen in Button6_Click.
    ''' </summary>
    Public m_strPath As String
    ''' <summary>
    ''' 增加图号
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim strName As String
        strName = InputBox("请输入标准图号名称：", "输入图号")
        ' InputBox returns an empty string both for Cancel and for blank input, so both end here.
        If strName = "" Then Exit Sub

        Dim strMapNumber As String = strName
        ' The converted number stays in strMapNumber only; the duplicate check and the list use
        ' the trimmed text as typed, and OK_Button converts each entry again.
        If Utilities.IsMapNumNoMessage(strMapNumber) = False Then
            '同一化矢量数据图号
            Dim cDXFNumberConvert As New clsDXTNumConvert
            strMapNumber = cDXFNumberConvert.GetNewDXTNumber(strName)
            If strMapNumber = "" Then
            End If
        End If

        Dim bIsExists As Boolean = False
        Dim i As Integer
        ' The comparison is case-insensitive on trimmed text, so "abc " is rejected when "ABC" is
        ' already listed.
        For i = 0 To lstMapNO.Items.Count - 1
            If UCase(lstMapNO.Items(i)) = UCase(Trim(strName)) Then
                bIsExists = True
                Exit For
            End If
        Next
        If bIsExists = False Then
            lstMapNO.Items.Add(Trim(strName))
        Else
            MsgBox("你输入的图幅名已经在列表中！", vbInformation, "错误！")
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim i As Integer
        Try
            If lstMapNO.SelectedItems.Count < 1 Then
                Exit Sub '没有选择，直接返回。
            End If
            ' Removal goes from the last selected index down, because each Remove shrinks
            ' SelectedItems and would shift the indexes still to be visited.
            For i = (lstMapNO.SelectedItems.Count - 1) To 0 Step -1
                lstMapNO.Items.Remove(lstMapNO.SelectedItems(i))
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            Dim i As Long
            Dim strName As String
            Dim bIsExists As Boolean
            If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim sr As System.IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(OpenFileDialog1.FileName)
                ' Each line is trimmed and checked against the list as it grows, so duplicates
                ' inside the same file are dropped too; a blank line becomes one empty entry the
                ' first time it appears.
                Do While sr.EndOfStream <> True
                    strName = sr.ReadLine()
                    bIsExists = False
                    For i = 0 To lstMapNO.Items.Count - 1
                        If UCase(lstMapNO.Items(i)) = UCase(Trim(strName)) Then
                            bIsExists = True
                            Exit For
                        End If
                    Next
                    If bIsExists = False Then
                        lstMapNO.Items.Add(Trim(strName))
                    End If
                Loop
                sr.Close()
            End If
        Catch ex As Exception
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Try
            Dim i As Long
            SaveFileDialog1.Title = "请输入要输出的文本文件名"
            SaveFileDialog1.Filter = "文本文件(*.txt)|*.txt"
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' False overwrites any existing file; one entry per line is the same layout
                ' Button3 reads back.
                Dim sw As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)
                For i = 0 To lstMapNO.Items.Count - 1
                    sw.WriteLine(lstMapNO.Items(i))
                Next
                sw.Close()
            End If
        Catch ex As Exception
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Only the sheet list is cleared; lstReport keeps its lines.
        lstMapNO.Items.Clear()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Both a non-empty list and an output folder are required before any export starts.
        If lstMapNO.Items.Count < 1 Then
            MsgBox("请先输入图号！", MsgBoxStyle.Information, "提示")
            Exit Sub
        End If
        If Trim(TextBox1.Text) = "" Then
            MsgBox("请先输入要输出的文件名！", MsgBoxStyle.Information, "提示")
            Exit Sub
        End If
        Dim i As Integer
        Dim strMapNumber As String
        Dim strDxtMapNumber As String
        Dim m_pEnvelope As IEnvelope
        Dim pPolygon As IPolygon
        Dim strFile As String
        lstReport.Items.Add("")
        Dim NewSR As ISpatialReference
        ' Sheet polygons are requested in the map's own spatial reference so that they line up
        ' with the view being exported.
        NewSR = m_pMap.SpatialReference
        ProgressBar1.Value = 0
        ProgressBar1.Step = 1
        ProgressBar1.Minimum = 0
        ' Maximum equals the entry count and the value is stepped at the top of every iteration,
        ' skipped sheets included, so the bar ends full.
        ProgressBar1.Maximum = lstMapNO.Items.Count

        For i = 0 To lstMapNO.Items.Count - 1
            ProgressBar1.Value = ProgressBar1.Value + 1
            ProgressBar1.Refresh()

            ' The entry as listed names the output file; only strDxtMapNumber is used to look up
            ' the polygon.
            strMapNumber = lstMapNO.Items(i)
            '将图号同一化为矢量数据的图号
            strDxtMapNumber = strMapNumber
            ' Entries not recognised as standard numbers are converted first; if conversion yields
            ' an empty string the sheet is skipped with no report line.
            If Utilities.IsMapNumNoMessage(strDxtMapNumber) = False Then
                Dim cDXFNumberConvert As New clsDXTNumConvert
                strDxtMapNumber = cDXFNumberConvert.GetNewDXTNumber(strDxtMapNumber)
                If strDxtMapNumber = "" Then
                    Continue For
                End If
                ' A missing polygon is logged with two blank lines and the loop moves on without
                ' exporting.
                pPolygon = Utilities.GetPolygonForMapNum(strDxtMapNumber, m_pGCS, NewSR)
                If pPolygon Is Nothing Then
                    lstReport.Items.Add("          不能得到图号为 " & strMapNumber & " 的多边形数据，该图幅数据不能被提取。")
                    lstReport.Items.Add("")
                    lstReport.Items.Add("")
                    Continue For
                End If
                ' The envelope sets both the pixel size of the output and the map extent drawn.
                m_pEnvelope = pPolygon.Envelope
                ' For example, folder C:\out, entry X and RadioButton3 give C:\out\X.pdf with
                ' m_FilterIndex 3.
                strFile = Trim(TextBox1.Text) & "\" & strMapNumber
                If RadioButton1.Checked = True Then
                    strFile = strFile & ".ai"
                    m_FilterIndex = 1
                ElseIf RadioButton2.Checked = True Then
                    strFile = strFile & ".emf"
                    m_FilterIndex = 2
                ElseIf RadioButton3.Checked = True Then
                    strFile = strFile & ".pdf"
                    m_FilterIndex = 3
                ElseIf RadioButton4.Checked = True Then
                    strFile = strFile & ".ps"
                    m_FilterIndex = 4
                ElseIf RadioButton5.Checked = True Then
                    strFile = strFile & ".svg"
                    m_FilterIndex = 5
                ElseIf RadioButton6.Checked = True Then
                    strFile = strFile & ".bmp"
                    m_FilterIndex = 6
                ElseIf RadioButton7.Checked = True Then
                    strFile = strFile & ".gif"
                    m_FilterIndex = 7
                ElseIf RadioButton8.Checked = True Then
                    strFile = strFile & ".jpeg"
                    m_FilterIndex = 8
                ElseIf RadioButton9.Checked = True Then
                    strFile = strFile & ".png"
                    m_FilterIndex = 9
                ElseIf RadioButton10.Checked = True Then
                    strFile = strFile & ".tiff"
                    m_FilterIndex = 10
                End If
                ' The clip limits drawing to the sheet polygon; ExportFile catches its own
                ' exceptions, so the reset two lines down also runs after a failed sheet and the
                ' next sheet starts unclipped.
                Dim pMap As IMap = m_pActiveView
                pMap.ClipGeometry = pPolygon
                ExportFile(strFile, strMapNumber, m_pEnvelope)
                pMap.ClipGeometry = Nothing
            Else
                ' Entries already in standard form skip conversion, and the same polygon, file
                ' name, clip and export steps follow.
                pPolygon = Utilities.GetPolygonForMapNum(strDxtMapNumber, m_pGCS, NewSR)
                If pPolygon Is Nothing Then
                    lstReport.Items.Add("          不能得到图号为 " & strMapNumber & " 的多边形数据，该图幅数据不能被提取。")
                    lstReport.Items.Add("")
                    lstReport.Items.Add("")
                    Continue For
                End If
                m_pEnvelope = pPolygon.Envelope
                strFile = Trim(TextBox1.Text) & "\" & strMapNumber
                If RadioButton1.Checked = True Then
                    strFile = strFile & ".ai"
                    m_FilterIndex = 1
                ElseIf RadioButton2.Checked = True Then
                    strFile = strFile & ".emf"
                    m_FilterIndex = 2
                ElseIf RadioButton3.Checked = True Then
                    strFile = strFile & ".pdf"
                    m_FilterIndex = 3
                ElseIf RadioButton4.Checked = True Then
                    strFile = strFile & ".ps"
                    m_FilterIndex = 4
                ElseIf RadioButton5.Checked = True Then
                    strFile = strFile & ".svg"
                    m_FilterIndex = 5
                ElseIf RadioButton6.Checked = True Then
                    strFile = strFile & ".bmp"
                    m_FilterIndex = 6
                ElseIf RadioButton7.Checked = True Then
                    strFile = strFile & ".gif"
                    m_FilterIndex = 7
                ElseIf RadioButton8.Checked = True Then
                    strFile = strFile & ".jpeg"
                    m_FilterIndex = 8
                ElseIf RadioButton9.Checked = True Then
                    strFile = strFile & ".png"
                    m_FilterIndex = 9
                ElseIf RadioButton10.Checked = True Then
                    strFile = strFile & ".tiff"
                    m_FilterIndex = 10
                End If

                Dim pMap As IMap = m_pActiveView
                pMap.ClipGeometry = pPolygon
                ExportFile(strFile, strMapNumber, m_pEnvelope)
                pMap.ClipGeometry = Nothing

            End If
        Next
        ' The log prompt comes after all sheets; cancelling it skips the log, but the form still
        ' closes with OK.
        Try
            Dim i1 As Long
            SaveFileDialog1.Title = "请输入要输出的日志文件名"
            SaveFileDialog1.Filter = "文本文件(*.txt)|*.txt"
            SaveFileDialog1.FileName = ""
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim sw As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)
                For i1 = 0 To lstReport.Items.Count - 1
                    sw.WriteLine(lstReport.Items(i1))
                Next
                sw.Close()
            End If
        Catch ex As Exception
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        FolderBrowserDialog1.Description = "请选择要保存的目录。"
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox1.Text = FolderBrowserDialog1.SelectedPath
            m_strPath = TextBox1.Text
            ' The image-type box is enabled only for the raster formats, BMP through TIFF.
            If RadioButton6.Checked Or RadioButton7.Checked Or RadioButton8.Checked Or RadioButton9.Checked Or RadioButton10.Checked Then
                ComboBox1.Enabled = True
            Else
                ComboBox1.Enabled = False
            End If
        End If
    End Sub

    Private Sub frmDataExoprt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This default matches the true-colour branch in ExportFile.
        ComboBox1.Text = "24位真彩色"
    End Sub
    ''' <summary>
    ''' The exporter is built from m_FilterIndex and sized from the envelope. Image type or
    ''' resampling is then set, and the area is rendered. Any exception, including an unset format
    ''' code that leaves m_ExportFile Nothing, is logged for this sheet and not rethrown.
    ''' </summary>
    Private Sub ExportFile(ByVal FileName As String, ByVal strMapNo As String, ByVal m_pEnv As ESRI.ArcGIS.Geometry.IEnvelope)
        Dim m_ExportFile As ESRI.ArcGIS.Output.IExport
        Dim m_pOutputRasterSettings As ESRI.ArcGIS.Display.IOutputRasterSettings
        Dim m_outputRect As tagRECT
        Dim m_printRect As tagRECT
        Dim m_Hdc As Long
        Dim m_Resolution As Integer
        ' The 96 dpi screen baseline is used to scale screen-pixel sizes up to the requested
        ' output resolution.
        Dim ScreenResolution As Integer = 96
        Try
            lstReport.Items.Add("==========开始保存图号为 " & strMapNo & " 的栅格数据...")
            m_ExportFile = Nothing
            Select Case m_FilterIndex
                Case 1
                    m_ExportFile = New ESRI.ArcGIS.Output.ExportAI
                Case 2
                    m_ExportFile = New ESRI.ArcGIS.Output.ExportEMF
                Case 3
                    m_ExportFile = New ESRI.ArcGIS.Output.ExportPDF
                Case 4
                    m_ExportFile = New ESRI.ArcGIS.Output.ExportPS
                Case 5
                    m_ExportFile = New ESRI.ArcGIS.Output.ExportSVG
                Case 6
                    m_ExportFile = New ESRI.ArcGIS.Output.ExportBMP
                Case 7
                    m_ExportFile = New ESRI.ArcGIS.Output.ExportGIF
                Case 8
                    m_ExportFile = New ESRI.ArcGIS.Output.ExportJPEG
                Case 9
                    m_ExportFile = New ESRI.ArcGIS.Output.ExportPNG
                Case 10
                    m_ExportFile = New ESRI.ArcGIS.Output.ExportTIFF
            End Select
            '输出区域赋值
            m_outputRect.left = 0
            ' The envelope is measured in screen pixels at the view's current scale; see
            ' ConvertRWToPixels.
            m_outputRect.right = ConvertRWToPixels(m_pEnv.Width())
            m_outputRect.top = 0
            m_outputRect.bottom = ConvertRWToPixels(m_pEnv.Height())
            m_ExportFile.ExportFileName = FileName
            ' Non-numeric resolution text throws here and ends up as this sheet's error line.
            m_Resolution = CLng(TextBox2.Text)
            m_ExportFile.Resolution = m_Resolution
            ' Only the raster exporters implement IExportImage; combo text that matches none of
            ' the labels leaves the exporter's own image type.
            If TypeOf m_ExportFile Is ESRI.ArcGIS.Output.IExportImage Then
                Dim pImage As ESRI.ArcGIS.Output.IExportImage
                pImage = m_ExportFile
                '增加设置图象类型的语句
                If ComboBox1.Text = "黑白二值图（1位蒙版色）" Then
                    pImage.ImageType = ESRI.ArcGIS.Output.esriExportImageType.esriExportImageTypeBiLevelMask
                ElseIf ComboBox1.Text = "黑白二值图（1位阈值）" Then
                    pImage.ImageType = ESRI.ArcGIS.Output.esriExportImageType.esriExportImageTypeBiLevelThreshold
                ElseIf ComboBox1.Text = "8位灰度" Then
                    pImage.ImageType = ESRI.ArcGIS.Output.esriExportImageType.esriExportImageTypeGrayscale
                ElseIf ComboBox1.Text = "8位假彩色" Then
                    pImage.ImageType = ESRI.ArcGIS.Output.esriExportImageType.esriExportImageTypeIndexed
                ElseIf ComboBox1.Text = "24位真彩色" Then
                    pImage.ImageType = ESRI.ArcGIS.Output.esriExportImageType.esriExportImageTypeTrueColor
                End If
            ElseIf TypeOf m_ExportFile Is ESRI.ArcGIS.Display.IOutputRasterSettings Then
                Dim pSetting As ESRI.ArcGIS.Display.IOutputRasterSettings
                pSetting = m_ExportFile
                pSetting.ResampleRatio = 1
                pSetting = Nothing
            End If

            ' Screen pixels are scaled to output pixels: with 400 screen pixels at 300 dpi, 400 ×
            ' 300 / 96 = 1250; tagRECT holds whole numbers, so fractions are converted on
            ' assignment.
            m_printRect.left = m_outputRect.left * (m_Resolution / ScreenResolution)
            m_printRect.top = m_outputRect.top * (m_Resolution / ScreenResolution)
            m_printRect.right = m_outputRect.right * (m_Resolution / ScreenResolution)
            m_printRect.bottom = m_outputRect.bottom * (m_Resolution / ScreenResolution)

            Dim m_pPixelBounds As ESRI.ArcGIS.Geometry.IEnvelope
            m_pPixelBounds = New ESRI.ArcGIS.Geometry.Envelope
            ' PixelBounds matches printRect, so the output image has exactly the size that Output
            ' draws into.
            m_pPixelBounds.PutCoords(m_printRect.left, m_printRect.top, m_printRect.right, m_printRect.bottom)
            m_ExportFile.PixelBounds = m_pPixelBounds

            ' Raster outputs also get a world file built from the sheet extent, so the image can
            ' be georeferenced.
            If TypeOf m_ExportFile Is ESRI.ArcGIS.Output.IExportImage Then
                '增加下列设置
                Dim pWorldFileSet As ESRI.ArcGIS.Output.IWorldFileSettings
                pWorldFileSet = m_ExportFile
                pWorldFileSet.MapExtent = m_pEnv
                pWorldFileSet.OutputWorldFile = True
            End If
            '开始输出
            m_Hdc = m_ExportFile.StartExporting
            ' The order matters: StartExporting supplies the device context that Output draws
            ' into, and Finish then Cleanup must follow. If Output throws, both still run and
            ' the Catch logs the sheet.
            Try
                ' The sheet envelope is drawn into printRect at m_Resolution; the clip geometry
                ' set by OK_Button restricts what appears.
                m_pActiveView.Output(m_Hdc, m_Resolution, m_printRect, m_pEnv, Nothing)
            Finally
                m_ExportFile.FinishExporting()
                m_ExportFile.Cleanup()
            End Try

            lstReport.Items.Add("          保存图号为 " & strMapNo & " 的栅格数据完成。")
            lstReport.Items.Add("")
            m_pOutputRasterSettings = Nothing
        Catch ex As Exception

            ' The caller's loop continues with the next sheet after this entry.
            lstReport.Items.Add("          保存图号为 " & strMapNo & " 的栅格数据出现错误。错误原因：" & ex.Message)
            lstReport.Items.Add("")
        End Try
    End Sub
    ''' <summary>
    ''' Map units per pixel come from the visible map width divided by the device frame width, and
    ''' the value is divided by that ratio. For example, 2000 units across 800 pixels gives 2.5, so
    ''' 1000 units becomes 400 pixels. The horizontal ratio is used for heights as well.
    ''' </summary>
    Private Function ConvertRWToPixels(ByVal RWUnits As Double) As Double
        'Converts real world units to pixels.
        Dim pDispTrans As IDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
        Dim pDeviceFrame As tagRECT = pDispTrans.DeviceFrame

        Dim iDeviceWidth As Long = pDeviceFrame.right - pDeviceFrame.left
        Dim iMapWidth As Double = pDispTrans.VisibleBounds.Width

        Dim dXRatio As Double = (iMapWidth / iDeviceWidth)
        Return (RWUnits / dXRatio)
    End Function
    ''' <summary>
    ''' This constructor leaves m_pMap and m_pActiveView unset, while OK_Button and ExportFile both
    ''' read them, so exporting needs the constructor that takes a map.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' m_pActiveView is the same map object seen through IActiveView; the label shows the name of
    ''' the map's spatial reference.
    ''' </summary>
    Public Sub New(ByVal pmap As IMap, ByVal pGCS As ISpatialReference)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_pMap = pmap
        m_pActiveView = m_pMap
        m_pGCS = pGCS
        Me.Label5.Text = m_pMap.SpatialReference.Name
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the button losing its check as well as the one gaining it, so the
    ''' list is rebuilt on each raster format change.
    ''' </summary>
    Private Sub RadioButton7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton6.CheckedChanged, RadioButton7.CheckedChanged, RadioButton8.CheckedChanged, RadioButton9.CheckedChanged, RadioButton10.CheckedChanged
        RadioChanged()
    End Sub

    ''' <summary>
    ''' The image type only applies to IExportImage exporters, so the box is disabled for the five
    ''' vector formats.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click, RadioButton2.Click, RadioButton3.Click, RadioButton4.Click, RadioButton5.Click
        ComboBox1.Enabled = False
    End Sub
    Private Sub RadioButton6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton6.Click, RadioButton7.Click, RadioButton8.Click, RadioButton9.Click, RadioButton10.Click
        ComboBox1.Enabled = True
        ' With the CheckedChanged handler above, RadioChanged can run more than once for a single
        ' click.
        RadioChanged()
    End Sub
    Private Sub RadioChanged()
        ' Items are rebuilt per format: all five types for BMP, PNG and TIFF; four without true
        ' colour for GIF, defaulting to 8-bit indexed; grayscale and true colour for JPEG,
        ' defaulting to true colour.
        Me.ComboBox1.Items.Clear()
        If RadioButton6.Checked Or RadioButton9.Checked Or RadioButton10.Checked Then
            Me.ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色", "24位真彩色"})
        ElseIf RadioButton7.Checked Then
            Me.ComboBox1.Items.AddRange(New Object() {"黑白二值图（1位蒙版色）", "黑白二值图（1位阈值）", "8位灰度", "8位假彩色"})
            Me.ComboBox1.Text = "8位假彩色"
        ElseIf RadioButton8.Checked Then
            Me.ComboBox1.Items.AddRange(New Object() {"8位灰度", "24位真彩色"})
            Me.ComboBox1.Text = "24位真彩色"
        Else
            ComboBox1.Enabled = False
        End If
        Me.ComboBox1.Update()
    End Sub


End Class
