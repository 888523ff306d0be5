' Exports the feature classes of a personal geodatabase (Access .mdb) into one DWG file built from
' a template, and carries extended attributes from a separately opened workspace and table. The
' caller first sets the source MDB path, the output file, the template path and the public
' extended-attribute fields. It then calls ConvertMdb2Dwg, passing a label and a progress bar for
' feedback. ConvertMdb2Dwg runs bCheckValid, configures the DWG writer and the attribute manager,
' opens the MDB, counts its datasets to size the progress bar, and then walks the same datasets
' again to write each feature class. Failures are shown in a message box and return False.
Imports System
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesGDB
Imports DXEXTENDATTRMANAGERLib
Imports DWGCORE_COMLib

Public Class CDistConvert
    ''' <summary>
    ''' Path of the source personal geodatabase, opened through AccessWorkspaceFactory in
    ''' ConvertMdb2Dwg.
    ''' </summary>
    Dim m_strMDB As String
    Dim m_strFile As String
    Dim m_strModal As String

    ''' <summary>
    ''' Must be non-empty for bCheckValid to pass, together with m_ipExtend and m_ipTable.
    ''' </summary>
    Public m_strTable As String
    '扩展属性的MDB源
    Public m_ipExtend As IWorkspace
    '扩展属性的table
    Public m_ipTable As ITable

    Public Property StrMDB()
        Get
            StrMDB = m_strMDB
        End Get
        Set(ByVal Value)
            m_strMDB = Value
        End Set
    End Property

    Public Property StrFile()
        Get
            StrFile = m_strFile
        End Get
        Set(ByVal Value)
            m_strFile = Value
        End Set
    End Property

    '生成地形图或等高线的模版文件
    Public Property StrModal()
        Get
            StrModal = m_strModal
        End Get
        Set(ByVal Value)
            m_strModal = Value
        End Set
    End Property

    '根据mdb生成dwgfiles,
    Public Function ConvertMdb2Dwg(ByRef pLable As System.Windows.Forms.Label, ByRef pProgress As System.Windows.Forms.ProgressBar)

        ' Any exception from the COM components or the geodatabase calls reaches the outer Catch,
        ' which shows its message and returns False; the function declares no return type, so its
        ' True or False comes back as an Object.
        Try
            '检查所需要的条件是否满足
            If Not bCheckValid() Then
                Return False
            End If
            Dim ipFWorkspace As IFeatureWorkspace
            Dim ipDxExtendAttrTbManagerPtr As IDxExtendAttrTbManager
            Dim pPropertySet As IPropertySet
            Dim pWorkspaceFactory As IWorkspaceFactory
            Dim pWorkspace As IWorkspace
            Dim pdwgwriterPtr As IDwgWriter
            pLable.Text = "正在创建DwgWriter组件..."
            ' The writer gets the extended-attribute workspace before PrepareWriteDwg receives the
            ' template and output paths; the attribute manager is attached after that and before
            ' any feature class is written.
            pdwgwriterPtr = New DwgWriterClass
            pLable.Text = "正在设置外部扩展属性表..."
            pdwgwriterPtr.RWorkSpace = m_ipExtend
            pLable.Text = "正在准备写入DWG文件"
            pdwgwriterPtr.PrepareWriteDwg(m_strModal, m_strFile)
            pLable.Text = "正在创建DxExtendAttrTbManager组件..."

            ipDxExtendAttrTbManagerPtr = New DxExtendAttrTbManagerClass
            If ipDxExtendAttrTbManagerPtr Is Nothing Then
                MsgBox("创建IDxExtendAttrTbManagerPtr对象失败!", MsgBoxStyle.Information, "提示")
                Return False
            End If
            pLable.Text = "正在初始化DxExtendAttrTbManager组件对象..."
            ' Binds the manager to the extended-attribute workspace and table that bCheckValid
            ' required.
            ipDxExtendAttrTbManagerPtr.InitFromWorkspace(m_ipExtend, m_ipTable)
            pdwgwriterPtr.ExtendAttrTbManager = ipDxExtendAttrTbManagerPtr
            pPropertySet = New PropertySetClass
            pPropertySet.SetProperty("DATABASE", m_strMDB)
            pWorkspaceFactory = New AccessWorkspaceFactoryClass
            Try
                ' Only the open call is guarded here, so an unreadable MDB gets its own message
                ' instead of the generic conversion error.
                pWorkspace = pWorkspaceFactory.Open(pPropertySet, 0)
            Catch ex As Exception
                MsgBox("打开数据库出错！", MsgBoxStyle.Information, "提示")
                Return False
            End Try

            ipFWorkspace = pWorkspace

            ' First pass: counts the subsets of every feature dataset plus every standalone
            ' feature class to size the progress bar; nothing is written yet.
            Dim lTOtalFeatureCount As Integer
            lTOtalFeatureCount = 0
            Dim ipFeatureClass As IFeatureClass
            Dim ipFDataset As IFeatureDataset
            Dim ipNewFds As IEnumDataset
            Dim ipDataset As IDataset
            Dim ipSubEnumDataSet As IEnumDataset
            Dim ipSubDS As IDataset
            If Not pWorkspace Is Nothing Then
                ipNewFds = pWorkspace.Datasets(esriDatasetType.esriDTFeatureDataset)
                ipNewFds.Reset()
                ipDataset = ipNewFds.Next
                Do Until ipDataset Is Nothing
                    ipFDataset = ipDataset
                    ipSubEnumDataSet = ipFDataset.Subsets
                    ipSubDS = ipSubEnumDataSet.Next
                    Do Until ipSubDS Is Nothing
                        ' Every subset is counted whatever its type, while the second pass steps
                        ' the bar only for subsets that cast to IFeatureClass.
                        lTOtalFeatureCount = lTOtalFeatureCount + 1
                        ipSubDS = ipSubEnumDataSet.Next
                    Loop
                    ipDataset = ipNewFds.Next
                Loop

                ipNewFds = pWorkspace.Datasets(esriDatasetType.esriDTFeatureClass)
                ipNewFds.Reset()
                ipDataset = ipNewFds.Next
                Do Until ipDataset Is Nothing
                    lTOtalFeatureCount = lTOtalFeatureCount + 1
                    ipDataset = ipNewFds.Next
                Loop
            End If

            With pProgress
                .Minimum = 0
                ' Example: two feature datasets holding 3 and 2 classes, plus 4 standalone
                ' classes, give Maximum = 9.
                .Maximum = lTOtalFeatureCount
                .Step = 1
                .Value = 0
            End With

            Dim ip_FDataset As IFeatureDataset
            Dim ip_NewFds As IEnumDataset
            Dim ip_DataSet As IDataset
            Dim ip_SubEnumDataSet As IEnumDataset
            Dim ip_NextDataset As IDataset
            Dim ip_FeatureClass As IFeatureClass

            Dim strDataName As String

            ' Second pass: repeats the same enumeration order, writes each class into the DWG
            ' prepared above and steps the bar once per written class.
            If Not pWorkspace Is Nothing Then
                ip_NewFds = pWorkspace.Datasets(esriDatasetType.esriDTFeatureDataset)
                ip_NewFds.Reset()
                ip_DataSet = ip_NewFds.Next
                Do Until ip_DataSet Is Nothing
                    ip_FDataset = ip_DataSet
                    ip_SubEnumDataSet = ip_FDataset.Subsets
                    ip_NextDataset = ip_SubEnumDataSet.Next
                    Do Until ip_NextDataset Is Nothing
                        strDataName = ip_NextDataset.Name
                        pLable.Text = "正在转换要素集" & strDataName
                        ' TryCast yields Nothing for subsets that are not feature classes, so
                        ' those are skipped without writing.
                        ip_FeatureClass = TryCast(ip_NextDataset, IFeatureClass)
                        If Not ip_FeatureClass Is Nothing Then
                            pdwgwriterPtr.FeatureClass2DwgFile(ip_FeatureClass)
                            pProgress.PerformStep()
                        End If
                        ip_NextDataset = ip_SubEnumDataSet.Next
                    Loop
                    ip_DataSet = ip_NewFds.Next
                Loop

                ip_NewFds = pWorkspace.Datasets(esriDatasetType.esriDTFeatureClass)
                ip_NewFds.Reset()
                ip_DataSet = ip_NewFds.Next
                Do Until ip_DataSet Is Nothing
                    strDataName = ip_DataSet.Name
                    pLable.Text = "正在转换要素集" & strDataName
                    ' Here the dataset is converted directly rather than with TryCast, because
                    ' this enumeration was requested as feature classes.
                    ip_FeatureClass = ip_DataSet
                    If Not ip_FeatureClass Is Nothing Then
                        pdwgwriterPtr.FeatureClass2DwgFile(ip_FeatureClass)
                        pProgress.PerformStep()
                    End If
                    ip_DataSet = ip_NewFds.Next
                Loop
            End If

            ' Resets the bar and clears the label, so the form returns to idle after success.
            pProgress.Value = 0
            pLable.Text = ""
            Return True
        Catch ex As Exception
            MsgBox("转换过程中出现错误,错误：" & ex.Message, MsgBoxStyle.Information, "提示")
            Return False
        End Try
    End Function

    '检查所需要的条件是否满足
    Private Function bCheckValid() As Boolean
        ' Checks run in order and stop at the first missing setting, showing one message for it;
        ' an unexpected exception also returns False, but without a message.
        Try
            If String.IsNullOrEmpty(m_strMDB) Then
                MsgBox("源数据MDB未设置!", MsgBoxStyle.Information, "提示")
                Return False
            End If

            If String.IsNullOrEmpty(m_strFile) Then
                MsgBox("输出DWG文件未设置!", MsgBoxStyle.Information, "提示")
                Return False
            End If

            If String.IsNullOrEmpty(m_strModal) Then
                MsgBox("dwg模板文件未设置!", MsgBoxStyle.Information, "提示")
                Return False
            End If

            ' The extended-attribute source is rejected as a unit: the table name, the workspace
            ' and the table must all be present.
            If String.IsNullOrEmpty(m_strTable) Or m_ipExtend Is Nothing Or m_ipTable Is Nothing Then
                MsgBox("扩展属性MDB未设置或设置不正确!", MsgBoxStyle.Information, "提示")
                Return False
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
