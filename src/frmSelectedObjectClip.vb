' Lets the user pick map layers that currently have selected features, choose an output format and
' location, and export each chosen layer's selection on Finish. Load lists qualifying layer names
' in ListBox1, and the move buttons shift names into ListBox2. Next on step 1 calls
' GetSelectedLayer to turn those names into m_pFeatureLayerCollection, and Finish runs pickupData
' over that collection with one helper class per format. The Next button is driven jointly by the
' list contents, the path in TextBox1 and bolStrikeDXF, which the DXF setting dialogs clear or
' set. The map-taking constructor must be used, since Load walks m_pMap.
Imports System.IO
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesGDB

Public Class frmSelectedObjectClip
    ''' <summary>
    ''' Set by the map constructor; Load, GetSelectedLayer and the query-definition dialog all look
    ''' layers up in it by name.
    ''' </summary>
    Public m_pMap As IMap
    ''' <summary>
    ''' Mirrors TextBox1 after the browse button closes, even when the dialog was cancelled; it is
    ''' public so the caller can read the chosen output location.
    ''' </summary>
    Public StrPath As String
    ''' <summary>
    ''' VB Collection, so it is 1-based; it holds IFeatureLayer objects rebuilt by GetSelectedLayer,
    ''' and pickupData walks it from 1 to Count.
    ''' </summary>
    Dim m_pFeatureLayerCollection As New Collection
    ''' <summary>
    ''' Read from the map once, in the constructor, and handed to every ClipSelectInFC2OutFC call as
    ''' the output spatial reference.
    ''' </summary>
    Dim m_pSpatialReference As ISpatialReference
    ''' <summary>
    ''' True when at least one name in ListBox2 matched a feature layer; when it is False,
    ''' pickupData skips all exporting but still shows the timing message and log prompt.
    ''' </summary>
    Dim m_bHasFeatureLayer As Boolean
    ''' <summary>
    ''' Created in optCut_Click, replaced by the settings form's object and checked by bCheckValid;
    ''' the DXF branch without optOut reads and fills its properties.
    ''' </summary>
    Dim mpCDistConvert As CDistConvert
    ''' <summary>
    ''' Holds clsFeatureClassQueryDef entries matched by layer name through mdComm; entries are
    ''' added only from the ListBox2 double-click dialog.
    ''' </summary>
    Dim m_pLayerQueryDefs As New Collection
    ''' <summary>
    ''' Copied from optOut.Checked at the start of pickupData; it chooses which of the two DXF
    ''' export paths runs.
    ''' </summary>
    Dim bolExpDXF As Boolean = False
    ''' <summary>
    ''' sDXFpath, sScale and sCode are filled only when FrmStrikeCondition is confirmed, and are
    ''' passed on to doSymbolScatterEx and writeDXF.
    ''' </summary>
    Dim sDXFpath As String
    Dim sScale As String
    Dim sCode As String
    ''' <summary>
    ''' Gates the Next button together with the path text. It starts True so the non-DXF formats
    ''' need no extra setting, is cleared when DXF is picked, and is set again only after a
    ''' conversion or scatter dialog succeeds.
    ''' </summary>
    Dim bolStrikeDXF As Boolean = True

    ''' <summary>
    ''' Moves every selected item from ListBox1 to ListBox2. Index 0 of SelectedIndices is taken
    ''' each time because removal re-indexes the selection: with items 1 and 3 selected, item 1
    ''' moves first, old item 3 becomes selected index 2, then moves, and the loop ends when nothing
    ''' is selected.
    ''' </summary>
    Private Sub cmdOneIn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOneIn1.Click
        While ListBox1.SelectedIndices.Count > 0
            ListBox2.Items.Add(ListBox1.Items(ListBox1.SelectedIndices(0)))
            ListBox1.Items.RemoveAt(ListBox1.SelectedIndices(0))
        End While
        ListBox1.ClearSelected()
        If ListBox1.Items.Count <> 0 Then
            cmdAllIn1.Enabled = True
        Else
            cmdAllIn1.Enabled = False
        End If
        cmdOneIn1.Enabled = False

        ' Next is allowed only while ListBox2 holds a layer, since GetSelectedLayer builds the
        ' export list from it.
        If ListBox2.Items.Count <> 0 Then
            cmdAllOut1.Enabled = True
            WizardControl1.NextButtonEnabled = True
        Else
            cmdAllOut1.Enabled = False
            WizardControl1.NextButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Appends all source items in order after whatever ListBox2 already holds, then empties the
    ''' source, so both single and bulk move-in buttons end up disabled.
    ''' </summary>
    Private Sub cmdAllIn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllIn1.Click
        Dim n As Integer
        For n = 0 To ListBox1.Items.Count - 1
            ListBox2.Items.Add(ListBox1.Items(n))
        Next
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

    ''' <summary>
    ''' Mirror of cmdOneIn1_Click in the other direction, with the same index-0 loop and the same
    ''' button and Next rules.
    ''' </summary>
    Private Sub cmdOneOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOneOut1.Click
        While ListBox2.SelectedIndices.Count > 0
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

    ''' <summary>
    ''' Returns every chosen layer to the source list, which leaves ListBox2 empty and the Next
    ''' button disabled.
    ''' </summary>
    Private Sub cmdAllOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllOut1.Click
        Dim n As Integer
        For n = 0 To ListBox2.Items.Count - 1
            ListBox1.Items.Add(ListBox2.Items(n))
        Next
        ListBox2.Items.Clear()
        cmdOneOut1.Enabled = False
        cmdAllOut1.Enabled = False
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

    ''' <summary>
    ''' Enables the single move-in button after a click in the source list.
    ''' </summary>
    Private Sub ListBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.Click
        If ListBox1.SelectedIndices.Count > 0 Then
            cmdOneIn1.Enabled = True
        Else
            cmdOneIn1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Moves only the item at SelectedIndex, the first selected one, then refreshes the buttons
    ''' exactly as cmdOneIn1_Click does.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        If ListBox1.SelectedIndex < 0 Then Exit Sub
        If ListBox1.SelectedIndices.Count < 1 Then Exit Sub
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


    ''' <summary>
    ''' Clicks with no selection exit early; otherwise the single move-out button is enabled.
    ''' </summary>
    Private Sub ListBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.Click
        If ListBox2.SelectedIndices.Count < 1 Then Exit Sub
        If ListBox2.SelectedIndices.Count > 0 Then
            cmdOneOut1.Enabled = True
        Else
            cmdOneOut1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the ArcGIS query property page for the chosen layer's feature class and, on OK, stores
    ''' the entered where clause in that layer's clsFeatureClassQueryDef.
    ''' </summary>
    Private Sub ListBox2_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.DoubleClick
        Try
            '该控件双击主要用于定义查询条件
            If ListBox2.SelectedIndex < 0 Then Exit Sub
            Dim bolIsNew As Boolean = False
            Dim pFeatureClassQueryDef As clsFeatureClassQueryDef = _
            mdComm.GetLayerQueryDefByLayerName(Me.m_pLayerQueryDefs, CStr(ListBox2.SelectedItem))
            ' A layer seen for the first time gets a new definition, but it joins
            ' m_pLayerQueryDefs only if the dialog is confirmed, so a cancelled first attempt
            ' leaves no entry.
            If pFeatureClassQueryDef Is Nothing Then
                pFeatureClassQueryDef = New clsFeatureClassQueryDef
                pFeatureClassQueryDef.m_LayerName = CStr(ListBox2.SelectedItem)
                bolIsNew = True
            End If
            Dim pFeatureClass As IFeatureClass = mdComm.GetFeatureClassByLayerName(Me.m_pMap, CStr(ListBox2.SelectedItem))
            If pFeatureClass Is Nothing Then
                MsgBox("没有找到该选择条目的要素类。", MsgBoxStyle.Critical, "错误")
                Exit Sub
            End If
            Dim pComPropertySheet As ESRI.ArcGIS.Framework.IComPropertySheet = New ESRI.ArcGIS.Framework.ComPropertySheet
            ' The set carrying the feature class is the object list EditProperties hands to the
            ' page.
            Dim pEnumObj As ESRI.ArcGIS.esriSystem.ISet = New ESRI.ArcGIS.esriSystem.Set
            pComPropertySheet.Title = "定义查询条件"
            pComPropertySheet.HideHelpButton = True
            pComPropertySheet.HideApplyButton = True
            pEnumObj.Add(pFeatureClass)
            pComPropertySheet.AddCategoryID(New ESRI.ArcGIS.esriSystem.UID)
            Dim pQueryPropertyPage As ESRI.ArcGIS.GeoDatabaseUI.IQueryPropertyPage = _
            New ESRI.ArcGIS.GeoDatabaseUI.QueryPropertyPage
            pQueryPropertyPage.Table = pFeatureClass
            Dim pComPropertyPage As ESRI.ArcGIS.Framework.IComPropertyPage = pQueryPropertyPage
            pComPropertyPage.Title = "定义过滤条件"
            pComPropertySheet.AddPage(pComPropertyPage)
            ' EditProperties returns True only when the sheet is closed with OK; an existing
            ' definition is updated in place, and a new one is added once.
            If pComPropertySheet.EditProperties(pEnumObj, 0) Then
                pFeatureClassQueryDef.m_WhereClause = pQueryPropertyPage.QueryFilter.WhereClause
                If bolIsNew Then
                    Me.m_pLayerQueryDefs.Add(pFeatureClassQueryDef)
                End If
            End If
        Catch ex As Exception
            MsgBox("定义查询条件时出现错误没有找到该选择条目的要素类。" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try
    End Sub

    ''' <summary>
    ''' The CheckedChanged handlers only change the prompt in Label9 to match the chosen format; the
    ''' Click handlers further down set the other controls.
    ''' </summary>
    Private Sub optSHP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSHP.CheckedChanged
        If optSHP.Checked = True Then
            Label9.Text = "输入要输出文件的路径名称："
        End If

    End Sub

    Private Sub optMDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMDB.CheckedChanged
        If optMDB.Checked = True Then Label9.Text = "输入要输出文件名称："
    End Sub
    Private Sub optFileGDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileGDB.CheckedChanged
        If optFileGDB.Checked = True Then
            Label9.Text = "输入要输出文件型空间数据库名称："
        End If
    End Sub

    ''' <summary>
    ''' Opens a folder browser for shapefiles and a save dialog for the MDB, GDB and DXF formats,
    ''' then puts the result into TextBox1.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If optSHP.Checked = True Then
            FolderBrowserDialog1.Description = "请选择要保存的SHP所在的目录。"
            If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                TextBox1.Text = FolderBrowserDialog1.SelectedPath
            End If
        ElseIf optMDB.Checked = True Then
            SaveFileDialog1.Title = "请选择要保存的个人空间数据库（MDB）名"
            SaveFileDialog1.Filter = "个人空间数据库（MDB）文件(*.mdb)|*.mdb"
            If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                TextBox1.Text = SaveFileDialog1.FileName
            End If
        ElseIf optFileGDB.Checked = True Then
            SaveFileDialog1.Title = "请选择要保存的文件型个人空间数据库名"
            SaveFileDialog1.Filter = "文件型个人空间数据库文件(*.gdb)|*.gdb"
            If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                TextBox1.Text = SaveFileDialog1.FileName
            End If
        ElseIf optFileDXF.Checked = True Then
            SaveFileDialog1.Title = "请选择要保存的DXF文件名"
            SaveFileDialog1.Filter = "DXF文件(*.dxf)|*.dxf"
            If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                TextBox1.Text = SaveFileDialog1.FileName
            End If
        End If
        ' An empty path always disables Next. A non-empty path enables it only when bolStrikeDXF
        ' is True; for DXF with no confirmed setting, Next stays as optFileDXF_Click left it.
        If Trim(TextBox1.Text) = "" Then
            WizardControl1.NextButtonEnabled = False
        ElseIf bolStrikeDXF = True Then
            WizardControl1.NextButtonEnabled = True
        End If
        StrPath = TextBox1.Text
    End Sub
    ''' <summary>
    ''' Leaves m_pMap and m_pSpatialReference unset, so Load cannot enumerate layers when this
    ''' constructor is used.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        '在此添加所有其它初始化代码
        '-----------------------
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal pmap As IMap)
        MyBase.New()
        '在此添加所有其它初始化代码
        InitializeComponent()
        '-----------------------
        m_pMap = pmap
        ' The spatial reference read here is the one every export later uses, even if the map's
        ' reference changes while the form is open.
        m_pSpatialReference = m_pMap.SpatialReference
        '-----------------------
        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Lists the names of the map's top-level feature layers whose selection yields at least one
    ''' feature.
    ''' </summary>
    Private Sub frmSelectedObjectClip_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '查找有选择集的图层
        Dim i As Long
        Dim pFeature As IFeature
        Dim pCursor As IFeatureCursor = Nothing
        For i = 0 To m_pMap.LayerCount - 1
            Dim ipLayer As ILayer
            ipLayer = m_pMap.Layer(i)
            If TypeOf ipLayer Is IFeatureLayer Then
                Dim pFeatureLayer As IFeatureLayer = ipLayer
                Dim ipSelection As IFeatureSelection = pFeatureLayer
                Dim enumLayerss As ISelectionSet = ipSelection.SelectionSet ' 取得所有的图层上被选中的要素Set
                If enumLayerss Is Nothing Then Continue For
                ' Fetching one row through a cursor over the selection set decides whether the
                ' layer has a selection; the cursor comes back through the ByRef argument.
                enumLayerss.Search(Nothing, False, pCursor)
                pFeature = pCursor.NextFeature
                If Not pFeature Is Nothing Then
                    ListBox1.Items.Add(ipLayer.Name)
                End If
                ' The cursor is released before the next layer so each layer gets its own search.
                pCursor = Nothing
            End If

        Next
    End Sub

    ''' <summary>
    ''' Rebuilds m_pFeatureLayerCollection from the names in ListBox2 by scanning every map layer
    ''' for each name. Two feature layers sharing a name are both added, and a name that matches
    ''' nothing is skipped silently. It returns True in every case.
    ''' </summary>
    Private Function GetSelectedLayer() As Boolean
        Dim i As Integer
        Dim ipLayer As ILayer
        Dim j As Integer
        ' The For bound is read once, so removing item 1 Count times empties the collection: a
        ' Count of 3 gives three removals, each shifting the rest down.
        For j = 1 To m_pFeatureLayerCollection.Count()
            m_pFeatureLayerCollection.Remove(1)
        Next
        m_bHasFeatureLayer = False
        For j = 0 To Me.ListBox2.Items.Count - 1
            For i = 0 To m_pMap.LayerCount - 1
                ipLayer = m_pMap.Layer(i)
                If ipLayer.Name = Me.ListBox2.Items(j) Then
                    If (TypeOf ipLayer Is IFeatureLayer) Then
                        m_bHasFeatureLayer = True
                        m_pFeatureLayerCollection.Add(ipLayer)
                    End If
                End If
            Next i
        Next j
        Return True
    End Function
    ''' <summary>
    ''' Runs the whole export on Finish. It times the run, optionally checks for pending offline
    ''' updates, then loops the collected layers for the chosen format. Each helper gets the layer,
    ''' the TextBox1 path, a trimmed layer name, the spatial reference, the report list, the labels
    ''' and the progress bars, and returns its record count ByRef. It then reports the elapsed
    ''' seconds, offers to save lstReport as text, and closes with OK. An exception in the outer
    ''' block shows a message and leaves the form open.
    ''' </summary>
    Private Sub pickupData()
        '数据提取开始。
        Dim t1 As Date = Now()
        Try
            '进行数据的提取入空间数据库 
            Dim bFlag As Boolean
            Dim pFeatureLayer As IFeatureLayer
            Dim bSuccess As Boolean
            Dim strOutPath As String
            Dim strFileName As String
            Dim lngItem As Integer
            Dim lngCount As Long
            '判断是否输出为DXF文件
            If optOut.Checked = True Then
                bolExpDXF = True
            Else
                bolExpDXF = False
            End If

            strOutPath = "" '输出文件路径
            strFileName = ""    '输出文件名
            bFlag = True

            If m_bHasFeatureLayer Then
                Dim lngSize As Long

                '可以离线更新的矢量输出文件
                If OptionUpdate.Checked Then
                    '检查是否存在最后一次挂接更新的离线数据
                    Dim lngModelCount As Long
                    Dim rsGet As ADODB.Recordset
                    rsGet = New ADODB.Recordset
                    Dim cmdGet As New ADODB.Command
                    cmdGet.ActiveConnection = gDBConnect
                    cmdGet.CommandText = "select count(*) from tbUpdateFeatures where UserID = ?"
                    ' The user ID is bound as a 4-byte integer parameter rather than concatenated
                    ' into the SQL text.
                    cmdGet.Parameters.Append(cmdGet.CreateParameter("UserID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, gUserID))
                    rsGet.Open(cmdGet, , ADODB.CursorTypeEnum.adOpenStatic)
                    If Not rsGet Is Nothing Then
                        lngModelCount = rsGet.Fields(0).Value
                        rsGet.Close()
                        ' The prompt appears only when the count is above one; a count of exactly
                        ' one continues without asking.
                        If lngModelCount > 1 Then
                            If MsgBox("存在离线更新数据,是否继续?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "提示") = MsgBoxResult.Yes Then
                            Else
                                Exit Sub
                            End If
                        End If
                    End If
                End If
                ' For shapefiles the folder itself is the output location; for MDB and GDB it is
                ' the parent of the chosen file, e.g. out\a.mdb gives out.
                If optSHP.Checked Then
                    strOutPath = TextBox1.Text
                Else
                    If optMDB.Checked Then
                        strOutPath = My.Computer.FileSystem.GetParentPath(TextBox1.Text)
                    ElseIf optFileGDB.Checked Then
                        strOutPath = My.Computer.FileSystem.GetParentPath(TextBox1.Text)
                    End If
                End If
                ' The main bar counts one step per layer and is advanced by adding to its current
                ' Value.
                ProgressBar1.Step = 1
                ProgressBar1.Minimum = 0
                ProgressBar1.Maximum = m_pFeatureLayerCollection.Count

                If optSHP.Checked Then
                    For lngItem = 1 To m_pFeatureLayerCollection.Count
                        ProgressBar1.Value = ProgressBar1.Value + 1
                        lbMainMessage.Text = "开始进行数据提取（" & lngItem & "/" & m_pFeatureLayerCollection.Count & "）..."
                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()

                        pFeatureLayer = m_pFeatureLayerCollection.Item(lngItem)
                        '取得输入的文件名
                        Dim ipDataset As IDataset = pFeatureLayer
                        strFileName = ipDataset.BrowseName
                        Dim lngPos As Long
                        ' Keeps the text after the first dot of the browse name, e.g. owner.Roads
                        ' becomes Roads. With no dot, InStr returns 0 and Mid from position 1
                        ' keeps the whole name.
                        lngPos = InStr(1, strFileName, ".")
                        strFileName = Mid(strFileName, lngPos + 1)
                        Dim lngRecCount As Long
                        Dim clsSelectShpData As New clsPickupSHP
                        '提取到SHP文件
                        bSuccess = clsSelectShpData.ClipSelectInFC2OutFC(pFeatureLayer, Trim(TextBox1.Text), strFileName, m_pSpatialReference, lstReport, lbLayerMessage, ProgressBar2, OptionUpdate.Checked, lngRecCount)
                        ' A failed layer clears bFlag, but the loop still goes on to the next
                        ' layer.
                        If bSuccess = False Then
                            bFlag = False
                        Else
                            ' Adds up the sizes of every file in the output folder whose base name
                            ' equals the layer name, covering all files of that shapefile. The
                            ' total is then divided by 1000 into a Long with banker's rounding, so
                            ' 2500 bytes gives 2.
                            Dim objDir As New IO.DirectoryInfo(Trim(TextBox1.Text))
                            Dim objFI As IO.FileInfo
                            Dim aryFI() As IO.FileInfo
                            aryFI = objDir.GetFiles
                            For Each objFI In aryFI
                                If System.IO.Path.GetFileNameWithoutExtension(objFI.Name) = strFileName Then lngSize = lngSize + objFI.Length
                            Next
                            lngSize = lngSize / 1000
                            ' strFileName is reused from here on as the status text.
                            strFileName = "提取选中要素到Shp成功。图层名：" & strFileName
                        End If
                    Next
                ElseIf optMDB.Checked Then
                    ' One helper instance serves every layer, and lngCount sums the record counts
                    ' each call returns.
                    lngCount = 0
                    Dim clsPickupMDBdata As New clsPickupMDB
                    For lngItem = 1 To m_pFeatureLayerCollection.Count
                        ProgressBar1.Value = ProgressBar1.Value + 1
                        lbMainMessage.Text = "开始进行数据提取（" & lngItem & "/" & m_pFeatureLayerCollection.Count & "）..."

                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()
                        pFeatureLayer = m_pFeatureLayerCollection.Item(lngItem)
                        '取得输入的文件名
                        Dim ipDataset As IDataset = pFeatureLayer
                        strFileName = ipDataset.BrowseName
                        Dim lngPos As Long
                        lngPos = InStr(1, strFileName, ".")
                        strFileName = Mid(strFileName, lngPos + 1)
                        Dim lngRecCount As Long
                        '提取指定数据库的空间数据
                        bSuccess = clsPickupMDBdata.ClipSelectInFC2OutFC(pFeatureLayer, Trim(TextBox1.Text), strFileName, m_pSpatialReference, lstReport, lbLayerMessage, ProgressBar2, OptionUpdate.Checked, lngRecCount)
                        If bSuccess = False Then
                            bFlag = False
                        Else
                        End If
                        lngCount = lngCount + lngRecCount
                        pFeatureLayer = Nothing
                    Next
                    clsPickupMDBdata = Nothing

                    ' The size is read from the database file after all layers are written;
                    ' FileInfo.Length throws if the file is absent, which lands in the outer
                    ' Catch.
                    Dim flInfo As FileInfo = New System.IO.FileInfo(Trim(TextBox1.Text))
                    lngSize = flInfo.Length
                    lngSize = lngSize / 1000
                    '完成
                    strFileName = "提取选中要素数据到MDB文件成功。提取图层数：" & lngItem - 1 & "。"
                ElseIf optFileGDB.Checked Then
                    ' A new helper is created for each layer here, unlike the MDB branch.
                    lngCount = 0

                    For lngItem = 1 To m_pFeatureLayerCollection.Count
                        ProgressBar1.Value = ProgressBar1.Value + 1
                        lbMainMessage.Text = "开始进行数据提取（" & lngItem & "/" & m_pFeatureLayerCollection.Count & "）..."

                        ProgressBar1.Refresh()
                        lbMainMessage.Refresh()
                        pFeatureLayer = m_pFeatureLayerCollection.Item(lngItem)
                        '取得输入的文件名
                        Dim ipDataset As IDataset = pFeatureLayer
                        strFileName = ipDataset.BrowseName
                        Dim lngPos As Long
                        lngPos = InStr(1, strFileName, ".")
                        strFileName = Mid(strFileName, lngPos + 1)
                        Dim lngRecCount As Long
                        Dim clsPickupFGDBdata As New clsPickupFGDB
                        '提取指定数据库的空间数据
                        bSuccess = clsPickupFGDBdata.ClipSelectInFC2OutFC(pFeatureLayer, Trim(TextBox1.Text), strFileName, m_pSpatialReference, lstReport, lbLayerMessage, ProgressBar2, OptionUpdate.Checked, lngRecCount)
                        If bSuccess = False Then
                            bFlag = False
                        Else
                        End If
                        lngCount = lngCount + lngRecCount
                    Next
                    ' The size is summed over the files directly inside the .gdb folder;
                    ' subfolders are not entered.
                    Dim objDir As New IO.DirectoryInfo(Trim(TextBox1.Text))
                    Dim objFI As IO.FileInfo
                    Dim aryFI() As IO.FileInfo
                    aryFI = objDir.GetFiles
                    For Each objFI In aryFI
                        lngSize = lngSize + objFI.Length
                    Next
                    lngSize = lngSize / 1000
                    '完成
                    strFileName = "提取选中要素数据到FileGDB文件成功。提取图层数：" & lngItem - 1 & "。"

                ElseIf optFileDXF.Checked Then
                    ' Without scattering, each layer is first written into a new scratch workspace
                    ' through clsPickupMDB, and mpCDistConvert then converts that workspace into
                    ' the file named in TextBox1.
                    If bolExpDXF = False Then
                        Dim ws As ESRI.ArcGIS.Geodatabase.IScratchWorkspaceFactory = New ESRI.ArcGIS.DataSourcesGDB.ScratchWorkspaceFactoryClass
                        Dim wsp As ESRI.ArcGIS.Geodatabase.IWorkspace = ws.CreateNewScratchWorkspace
                        Dim strWSpath As String
                        '生成临时文件
                        strWSpath = wsp.PathName
                        ' One extra progress step is reserved for the conversion, and the bar is
                        ' filled once ConvertMdb2Dwg returns.
                        ProgressBar1.Maximum = ProgressBar1.Maximum + 1
                        Dim lngMdbCount As Long = 0
                        Dim clsPickupMDBdata As New clsPickupMDB
                        For lngItem = 1 To m_pFeatureLayerCollection.Count
                            ProgressBar1.Value = ProgressBar1.Value + 1
                            lbMainMessage.Text = "开始进行数据提取（" & lngItem & "/" & m_pFeatureLayerCollection.Count & "）..."

                            ProgressBar1.Refresh()
                            lbMainMessage.Refresh()
                            pFeatureLayer = m_pFeatureLayerCollection.Item(lngItem)
                            '取得输入的文件名
                            Dim ipDataset As IDataset = pFeatureLayer
                            strFileName = ipDataset.BrowseName
                            Dim lngPos As Long
                            lngPos = InStr(1, strFileName, ".")
                            strFileName = Mid(strFileName, lngPos + 1)
                            Dim lngRecCount As Long
                            '提取指定数据库的空间数据
                            bSuccess = clsPickupMDBdata.ClipSelectInFC2OutFC(pFeatureLayer, strWSpath, strFileName, m_pSpatialReference, lstReport, lbLayerMessage, ProgressBar2, OptionUpdate.Checked, lngRecCount)
                            If bSuccess = False Then
                                bFlag = False
                            Else
                            End If
                            lngMdbCount = lngMdbCount + lngRecCount
                            pFeatureLayer = Nothing
                        Next
                        clsPickupMDBdata = Nothing
                        ' ConvertMdb2Dwg takes only the label and the bar, so the source workspace
                        ' path and target file must be set on the object first.
                        mpCDistConvert.StrMDB = strWSpath
                        mpCDistConvert.StrFile = TextBox1.Text
                        bSuccess = mpCDistConvert.ConvertMdb2Dwg(lbMainMessage, ProgressBar2)
                        '完成
                        ProgressBar1.Value = ProgressBar1.Maximum
                        ws = Nothing
                        wsp = Nothing
                        strFileName = "提取选中要素数据到DXF文件成功。提取图层数：" & lngItem - 1 & "。"
                    Else
                        ' The scattering path writes each layer's selected features through
                        ' doSymbolScatterEx into one scratch workspace, using the code and scale
                        ' from FrmStrikeCondition. writeDXF then produces the output once, after
                        ' all layers.
                        Dim objCut As New ARCSCATTERSYMBOLLib.CWalkScatterFeature

                        Dim ws As ESRI.ArcGIS.Geodatabase.IScratchWorkspaceFactory = New ESRI.ArcGIS.DataSourcesGDB.ScratchWorkspaceFactoryClass
                        '生成打散后临时文件
                        Dim wsp As ESRI.ArcGIS.Geodatabase.IWorkspace = ws.CreateNewScratchWorkspace

                        For lngItem = 1 To m_pFeatureLayerCollection.Count
                            ProgressBar1.Value = ProgressBar1.Value + 1
                            lbMainMessage.Text = "开始进行数据提取（" & lngItem & "/" & m_pFeatureLayerCollection.Count & "）..."

                            ProgressBar1.Refresh()
                            lbMainMessage.Refresh()
                            Dim pFeas As IFeatureSelection
                            pFeatureLayer = m_pFeatureLayerCollection.Item(lngItem)
                            pFeas = pFeatureLayer
                            Dim selFeas As ISelectionSet
                            ' The layer's own selection set is scattered, so only the selected
                            ' features are exported, as in the other branch.
                            selFeas = pFeas.SelectionSet
                            Try
                                ' Layers with an empty selection are skipped, and a failure on one
                                ' layer shows a message and moves on to the next.
                                If selFeas.Count > 0 Then
                                    '打散要素类(临时)
                                    objCut.doSymbolScatterEx(pFeatureLayer, selFeas, sCode, wsp, sScale)
                                End If
                            Catch ex As Exception

                                MessageBox.Show(String.Format("打散输出失败:{0}", ex.Message), "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End Try
                            ' Raises the layer's selection-changed notification after every layer,
                            ' whether or not scattering ran.
                            pFeas.SelectionChanged()
                        Next

                        Utilities.writeDXF(wsp, sDXFpath, TextBox1.Text, lbMainMessage, ProgressBar1, lbLayerMessage, ProgressBar2)
                        '完成

                        strFileName = "提取选中要素数据到DXF文件成功。提取图层数：" & lngItem - 1 & "。"
                    End If
                End If

            End If
            Dim t2 As Date = Now()
            Dim strValue As Object
            ' Whole seconds between start and end; the week arguments have no effect for a seconds
            ' interval, so a start at 10:00:05 and an end at 10:01:07 give 62.
            strValue = DateDiff(DateInterval.Second, t1, t2, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            MsgBox("数据转换完成。共花费时间：" & strValue & " 秒。    请按确定保存转换日志", MsgBoxStyle.Information, "信息")
            Try
                SaveFileDialog1.Title = "请输入要输出的日志文件名"
                SaveFileDialog1.Filter = "文本文件(*.txt)|*.txt"
                SaveFileDialog1.FileName = ""
                ' Writes one line per lstReport item, reusing lngCount as the index; opening with
                ' append False replaces an existing file.
                If SaveFileDialog1.ShowDialog = DialogResult.OK Then
                    Dim swFile As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)

                    For lngCount = 0 To lstReport.Items.Count - 1
                        swFile.WriteLine(lstReport.Items(lngCount))
                    Next
                    swFile.Close()
                End If
            Catch ex As Exception
                MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
            End Try
            ' bFlag is not consulted here, so the form returns OK whenever the export finishes
            ' without an exception.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox("运行程序时出现错误。错误原因：" & ex.Message, MsgBoxStyle.Critical, "错误")
        End Try

    End Sub

    ''' <summary>
    ''' Going back always re-enables Next, whatever the list and path state.
    ''' </summary>
    Private Sub WizardControl1_BackButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardClickEventArgs) Handles WizardControl1.BackButtonClick
        '在单击上一步一安钮触发的事件中加入事件代码
        Try
            WizardControl1.NextButtonEnabled = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes only after the user confirms; No keeps the wizard open at its current step.
    ''' </summary>
    Private Sub WizardControl1_CancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WizardControl1.CancelButtonClick
        '在单击“取消”按钮触发的事件中加入事件代码
        If MsgBox("你真的要退出数据提取系统吗？", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "确认退出") = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The export runs on the UI thread, which is why pickupData calls Refresh on the labels and
    ''' bars by hand.
    ''' </summary>
    Private Sub WizardControl1_FinishButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WizardControl1.FinishButtonClick
        '在单击“完成”按钮触发的事件中加入事件代码
        pickupData()
    End Sub

    ''' <summary>
    ''' When CurrentStepIndex is 1, it rebuilds the layer collection from ListBox2 and enables Next
    ''' only if a path has been entered; the other indices do nothing.
    ''' </summary>
    Private Sub WizardControl1_NextButtonClick(ByVal sender As WizardBase.WizardControl, ByVal args As WizardBase.WizardNextButtonClickEventArgs) Handles WizardControl1.NextButtonClick
        '在单击“下一步”按钮触发的事件中加入事件代码 
        Try
            WizardControl1.NextButtonText = "下一步"
            Select Case sender.CurrentStepIndex
                Case 1
                    GetSelectedLayer()
                    If Trim(TextBox1.Text) = "" Then
                        WizardControl1.NextButtonEnabled = False
                    Else
                        WizardControl1.NextButtonEnabled = True
                    End If
                Case 2
                Case 3
                Case 4
            End Select
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the browse button, this enables Next without checking TextBox1, and it turns on the
    ''' update option, which shapefile and DXF output turn off.
    ''' </summary>
    Private Sub optFileGDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileGDB.Click
        Label9.Text = "输入要输出文件型空间数据库名称："

        OptionOutput.Checked = True
        OptionUpdate.Enabled = True
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        bolStrikeDXF = True
    End Sub

    ''' <summary>
    ''' DXF output blocks Next and clears bolStrikeDXF until a conversion or scatter setting inside
    ''' GBoxDXF is confirmed.
    ''' </summary>
    Private Sub optFileDXF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFileDXF.Click
        OptionOutput.Checked = True
        OptionUpdate.Enabled = False
        GBoxDXF.Enabled = True
        WizardControl1.NextButtonEnabled = False
        bolStrikeDXF = False
    End Sub

    ''' <summary>
    ''' Shapefile output needs no extra setting, so bolStrikeDXF is restored and Next enabled.
    ''' </summary>
    Private Sub optSHP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSHP.Click
        OptionOutput.Checked = True
        OptionUpdate.Enabled = False
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        bolStrikeDXF = True
    End Sub

    ''' <summary>
    ''' Unlike the other format handlers, this one leaves OptionOutput as it is.
    ''' </summary>
    Private Sub optMDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMDB.Click
        OptionUpdate.Enabled = True
        GBoxDXF.Enabled = False
        WizardControl1.NextButtonEnabled = True
        bolStrikeDXF = True
    End Sub

    ''' <summary>
    ''' Shows FrmStrikeCondition modally. Cancelling it unchecks optOut and blocks Next; confirming
    ''' copies the DXF path, scale and code into the fields, and Next is enabled only if an output
    ''' path already exists.
    ''' </summary>
    Private Sub optOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOut.Click
        Dim pStrikeCondition As New FrmStrikeCondition

        pStrikeCondition.ShowDialog()

        If pStrikeCondition.diaglogResult = False Then
            optOut.Checked = False
            bolStrikeDXF = False
            WizardControl1.NextButtonEnabled = False
            Return
        Else
            sDXFpath = pStrikeCondition.sDXFPath
            sScale = pStrikeCondition.sScale
            sCode = pStrikeCondition.sCode
            bolStrikeDXF = True

            If Not TextBox1.Text = "" Then
                WizardControl1.NextButtonEnabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Requires a CDistConvert with a template, a table name, m_ipExtend and m_ipTable. It reports
    ''' the first missing item in a message box, and an exception returns False without any message.
    ''' </summary>
    Private Function bCheckValid() As Boolean
        Try
            If mpCDistConvert Is Nothing Then
                bCheckValid = False
                Exit Function
            End If
            If String.IsNullOrEmpty(mpCDistConvert.StrModal) Then
                MsgBox("dwg模板文件未设置!", MsgBoxStyle.Information, "提示")
                bCheckValid = False
                Exit Function
            End If
            If String.IsNullOrEmpty(mpCDistConvert.m_strTable) Or mpCDistConvert.m_ipExtend Is Nothing Or mpCDistConvert.m_ipTable Is Nothing Then
                MsgBox("扩展属性MDB未设置或设置不正确!", MsgBoxStyle.Information, "提示")
                bCheckValid = False
                Exit Function
            End If
            bCheckValid = True
        Catch ex As Exception
            bCheckValid = False
        End Try
    End Function

    ''' <summary>
    ''' Gives a fresh CDistConvert to frmConvertSetting and then adopts the form's
    ''' DistConvertObject. A cancelled dialog or a failed bCheckValid unchecks optCut and blocks
    ''' Next. Because Next is disabled first, an exception swallowed below also leaves it disabled.
    ''' </summary>
    Private Sub optCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCut.Click
        Try
            WizardControl1.NextButtonEnabled = False
            Dim pForm As frmConvertSetting = New frmConvertSetting
            mpCDistConvert = New CDistConvert
            pForm.InitForm(mpCDistConvert)

            pForm.ShowDialog(Me)
            If pForm.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
                optCut.Checked = False
                bolStrikeDXF = False
                WizardControl1.NextButtonEnabled = False
                Exit Sub
            End If
            mpCDistConvert = pForm.DistConvertObject
            If bCheckValid() = False Then
                optCut.Checked = False
                bolStrikeDXF = False
                WizardControl1.NextButtonEnabled = False
                Exit Sub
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
