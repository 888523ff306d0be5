Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>Clips the map's layers into ArcSDE by each polygon of a reference layer from outside the map: one feature
''' dataset per polygon and layer, named after the dataset name, the polygon's naming field value and the layer.</summary>
Public Class frmClip2SDEByOutRef
    ''' <summary>
    ''' Handed in by the constructor; its layer list fills the checklist on load, and its spatial
    ''' reference is the one every clip polygon is projected into.
    ''' </summary>
    Public m_pMap As IMap
    Dim m_pSpatialReference As ISpatialReference
    Dim m_pRefFeatureClass As IFeatureClass
    ''' <summary>
    ''' VB Collections are 1-based. The two collections are filled and cleared together, so item i
    ''' of one always belongs to item i of the other: polygon i is named by map number i.
    ''' </summary>
    Dim m_ClipgeometryCollection As New Collection
    Dim m_ClipMapNoCollection As New Collection
    Dim m_pFeatureLayerCollection As New Collection     '地图中可见的矢量图层，与CheckedListBox1同序
    ''' <summary>
    ''' Both this and m_sDSName come from the frmSDEParam dialog in Button2_Click. The wizard only
    ''' passes the SDE page once the workspace is set.
    ''' </summary>
    Dim m_pSDEWorkSpace As IFeatureWorkspace
    Dim m_sDSName As String

    Public Sub New(ByVal pmap As IMap, ByVal pGCS As ISpatialReference)
        InitializeComponent()
        m_pMap = pmap
        m_pSpatialReference = m_pMap.SpatialReference
    End Sub

    ''' <summary>
    ''' Lists only the map's top-level layers that are visible and are feature layers. The list is
    ''' kept in step with m_pFeatureLayerCollection, which pickupData relies on.
    ''' </summary>
    Private Sub frmClip2SDEByOutRef_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        For i = 0 To m_pMap.LayerCount - 1
            If m_pMap.Layer(i).Visible = True And TypeOf m_pMap.Layer(i) Is IFeatureLayer Then
                m_pFeatureLayerCollection.Add(m_pMap.Layer(i))
                CheckedListBox1.Items.Add(m_pMap.Layer(i).Name)
            End If
        Next
        ' Next stays off until a polygon reference layer and a naming field have been picked.
        WizardControl1.NextButtonEnabled = False
    End Sub

    '选择参考多边形图层
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim pDataLoader As DIST.DDP.DataLoader.IDataLoader
        pDataLoader = New DIST.DDP.DataLoader.DataLoader
        ' Cancelling the loader dialog leaves the previous reference layer and field list
        ' untouched.
        If pDataLoader.ShowFrame() = False Then Exit Sub
        ' The old field list is dropped and Next turned off before loading, so a field of the
        ' previous reference class cannot stay selected.
        ComboBox2.Text = ""
        ComboBox2.Items.Clear()
        WizardControl1.NextButtonEnabled = False
        pDataLoader.Reset()
        Try
            ' Only the loader's first layer is used. If the loader gives Nothing or a non-feature
            ' layer, the next lines throw and the Catch shows the message.
            Dim pFL As IFeatureLayer = pDataLoader.Next
            m_pRefFeatureClass = pFL.FeatureClass
            If m_pRefFeatureClass.ShapeType <> esriGeometryType.esriGeometryPolygon Then
                MessageBox.Show("请选择Polygon要素类！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            TextBox2.Text = CType(m_pRefFeatureClass, IDataset).Name
            Dim i As Integer
            ' Every field is offered, the shape field included. A field whose values turn out
            ' empty is rejected later, when it is selected.
            For i = 0 To m_pRefFeatureClass.Fields.FieldCount - 1
                ComboBox2.Items.Add(m_pRefFeatureClass.Fields.Field(i).Name)
            Next
        Catch ex As Exception
            MessageBox.Show(String.Format("获取参考面层失败：{0}", ex.Message), "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    '选择命名字段，取出各参考多边形及其名称
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        ' Next is turned off first, so every early exit below (no text, an empty value) leaves the
        ' wizard unable to go on.
        WizardControl1.NextButtonEnabled = False
        If ComboBox2.Text = "" Then Exit Sub
        m_ClipgeometryCollection.Clear()
        m_ClipMapNoCollection.Clear()
        Dim iFldNo As Integer = m_pRefFeatureClass.FindField(ComboBox2.Text)
        ' A search with no filter reads every feature of the reference class.
        Dim pFeatureCursor As IFeatureCursor = m_pRefFeatureClass.Search(Nothing, False)
        Dim pFeature As IFeature = pFeatureCursor.NextFeature
        Dim sMapNo As String
        While Not pFeature Is Nothing
            sMapNo = Utilities.ConvertDBNullToStr(pFeature.Value(iFldNo))
            ' A single feature with an empty or null naming value stops the scan. The collections
            ' keep the features read so far, but Next stays off until another field is picked.
            If sMapNo = "" Then
                MessageBox.Show("""" & ComboBox2.Text & """" & " 字段存在空值或不能获取有效字符，不能作为要素集的名称！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' ShapeCopy is used so that projecting below changes a copy, not the shape held by the
            ' feature.
            Dim pGeometry As IPolygon = pFeature.ShapeCopy
            ' Projecting into the map's reference puts the clip polygons in the same coordinates
            ' as the map.
            pGeometry.Project(m_pSpatialReference)
            m_ClipgeometryCollection.Add(pGeometry)
            m_ClipMapNoCollection.Add(sMapNo)
            pFeature = pFeatureCursor.NextFeature
        End While
        WizardControl1.NextButtonEnabled = True
    End Sub

    Private Sub CheckedListBox1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles CheckedListBox1.ItemCheck
        ' ItemCheck fires before the check state changes, so CheckedItems still counts the old
        ' state. With two items checked, unchecking one gives count 2 > 1 and Next stays on. With
        ' one checked, unchecking it gives 1 and Next goes off.
        If e.NewValue = CheckState.Checked Or CheckedListBox1.CheckedItems.Count > 1 Then WizardControl1.NextButtonEnabled = True Else WizardControl1.NextButtonEnabled = False
    End Sub

    'SDE连接及新要素集名
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim frm As New frmSDEParam(m_pSpatialReference)
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            m_pSDEWorkSpace = frm.m_pSDEWorkSpace
            m_sDSName = frm.txtFDName.Text
            TextBox1.Text = frm.txtSDEServer.Text & " : " & m_sDSName
            WizardControl1.NextButtonEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' These checks set Next on the page being entered. They matter when that page was filled in
    ''' before and is returned to later.
    ''' </summary>
    Private Sub WizardControl1_NextButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardNextButtonClickEventArgs) Handles WizardControl1.NextButtonClick
        ' CurrentStepIndex is the page being left: 0 reference layer, 1 layers, 2 SDE, 3 finish.
        Select Case sender.CurrentStepIndex
            Case 0
                If CheckedListBox1.CheckedItems.Count = 0 Then WizardControl1.NextButtonEnabled = False Else WizardControl1.NextButtonEnabled = True
            Case 1
                If m_pSDEWorkSpace Is Nothing Then WizardControl1.NextButtonEnabled = False Else WizardControl1.NextButtonEnabled = True
        End Select
    End Sub

    ''' <summary>
    ''' The page returned to was left with Next before, so its condition already held.
    ''' </summary>
    Private Sub WizardControl1_BackButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardClickEventArgs) Handles WizardControl1.BackButtonClick
        WizardControl1.NextButtonEnabled = True
    End Sub

    Private Sub WizardControl1_CancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WizardControl1.CancelButtonClick
        If MsgBox("你真的要退出数据提取系统吗？", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "确认退出") = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub

    Private Sub WizardControl1_FinishButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WizardControl1.FinishButtonClick
        pickupData()
    End Sub

    Private Sub pickupData()
        ' Start time for the elapsed seconds reported when the run ends.
        Dim t1 As Date = Now()
        Dim i, j As Integer
        Dim sMapNo, nodeName As String
        Dim pFeatureLayer As IFeatureLayer
        Dim pNewFC As IFeatureClass = Nothing
        Dim pCmdSDE As New clsPickupSDE(m_pSDEWorkSpace)
        Try
            ProgressBar1.Minimum = 0
            ProgressBar1.Value = 0
            ' Each pair of polygon and checked layer adds one step. For example, 3 polygons and 2
            ' checked layers give a maximum of 6, and the inner loop reaches exactly 6.
            ProgressBar1.Maximum = m_ClipgeometryCollection.Count * CheckedListBox1.CheckedItems.Count
            For i = 1 To m_ClipgeometryCollection.Count
                sMapNo = m_ClipMapNoCollection(i)
                lstReport.Items.Add("***********************开始进行编号为 " & sMapNo & " 数据提取...")
                For j = 1 To m_pFeatureLayerCollection.Count
                    ' Collection index j is 1-based and the checklist is 0-based. The two share
                    ' one order from the Load handler.
                    If Not CheckedListBox1.GetItemChecked(j - 1) Then Continue For
                    pFeatureLayer = m_pFeatureLayerCollection(j)
                    ProgressBar1.Value = ProgressBar1.Value + 1
                    lbMainMessage.Text = "总的进度：    正在进行编号为 " & sMapNo & " 的图层 " & pFeatureLayer.Name & " 数据提取..."
                    ProgressBar1.Refresh()
                    lbMainMessage.Refresh()
                    nodeName = CType(pFeatureLayer, IDataset).BrowseName
                    ' Keeps the text after the first dot, so "SDE.ROADS" becomes "ROADS". With no
                    ' dot, InStr gives 0 and Mid starts at 1, keeping the whole name. With dataset
                    ' name "DS" and map number "H50", the call below makes dataset "DS_H50_ROADS"
                    ' with class "ROADS_H50".
                    nodeName = Mid(nodeName, InStr(1, nodeName, ".") + 1)
                    ' ClipInFC2OutFC creates its feature dataset on every call, so each polygon and
                    ' layer gets a dataset of its own name.
                    pCmdSDE.ClipInFC2OutFC(pNewFC, pFeatureLayer, m_sDSName & "_" & sMapNo & "_" & nodeName, nodeName & "_" & sMapNo, m_ClipgeometryCollection(i), m_pSpatialReference, False, lstReport, lbLayerMessage, ProgressBar2)
                Next
            Next
            ' The log is saved only when the user picks a file. Cancelling the dialog still closes
            ' the form with OK.
            MsgBox("数据转换完成。共花费时间：" & DateDiff(DateInterval.Second, t1, Now()) & " 秒。    请按确定保存转换日志", MsgBoxStyle.Information, "信息")
            SaveFileDialog1.Title = "请输入要输出的日志文件名"
            SaveFileDialog1.Filter = "文本文件(*.txt)|*.txt"
            SaveFileDialog1.FileName = ""
            If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Append is False, so an existing file of that name is overwritten.
                Dim sw As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)
                For i = 0 To lstReport.Items.Count - 1
                    sw.WriteLine(lstReport.Items.Item(i))
                Next
                sw.Close()
            End If
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' An error in any clip ends the whole run. The form stays open, and lstReport holds
            ' the lines logged so far.
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
    End Sub
End Class
