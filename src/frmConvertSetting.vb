' A settings dialog that gathers conversion inputs into a CDistConvert object owned by the caller.
' InitForm must run before the dialog is used, because the OK handler and the MDB picker both
' write into that object. The DWG template picker only fills its text box, and that path is copied
' into StrModal when OK is pressed. Picking an MDB template opens it as an Access workspace and
' opens its ExtendAttribute table at once, storing the workspace, table and path, or clearing all
' three if either open fails. The caller reads the same object back through DistConvertObject.
Imports WizardBase
Imports GISServices
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesGDB

Public Class frmConvertSetting
    ''' <summary>
    ''' Holds nothing until InitForm runs, and both the OK handler and the MDB picker dereference
    ''' it.
    ''' </summary>
    Private pConvert As CDistConvert

    ''' <summary>
    ''' 初始化程序
    ''' </summary>
    ''' <param name="pCDistConvert"></param>
    ''' <returns></returns>
    ''' <remarks>2010-4-23 增加</remarks>
    Public Function InitForm(ByRef pCDistConvert As CDistConvert) As Boolean
        Try

            ' Keeps the caller's reference rather than a copy, so every field set by this form
            ' shows up in the caller's object.
            pConvert = pCDistConvert
            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' 返回参数类指针
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>2010-4-23 添加</remarks>
    Public ReadOnly Property DistConvertObject() As Object
        Get
            ' Typed as Object, so callers must cast it back to CDistConvert before using its
            ' fields.
            Return pConvert
        End Get
    End Property

    ''' <summary>
    ''' 按下确定键
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>2010-4-23 添加</remarks>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' If pConvert was never set, the assignment below throws and the result becomes Cancel
        ' instead of OK.
        Try
            '获取DWG模板文件路径
            pConvert.StrModal = ButtonEdit2.Text

            ' Only StrModal is written here, because the MDB fields were already filled when that
            ' template was picked.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Try
    End Sub

    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <remarks>2010-4-23 添加</remarks>
    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' 选择DWG模板文件
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>2010-4-23 添加</remarks>
    Private Sub ButtonEdit2_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEdit2.ButtonClick
        Try
            OpenFileDialog1.Title = "选择DWG模板文件"
            OpenFileDialog1.Filter = "AutoCAD文件 (*.dxf)|*.dxf"
            ' Clearing the name first means a cancelled dialog leaves it empty, so the check below
            ' exits and the text box keeps its old value.
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.Multiselect = False
            OpenFileDialog1.ShowDialog(Me)

            Dim strFilePath As String = OpenFileDialog1.FileName
            If String.IsNullOrEmpty(strFilePath) = True Then
                Exit Sub
            End If

            ButtonEdit2.Text = strFilePath

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' 选择转换Mdb模板文件
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>2010-4-23 添加</remarks>
    Private Sub ButtonEdit3_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEdit3.ButtonClick
        Try
            OpenFileDialog1.Title = "选择转换模板文件"
            OpenFileDialog1.Filter = "转换模板数据库 (*.mdb)|*.mdb"
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.Multiselect = False
            OpenFileDialog1.ShowDialog(Me)

            Dim strFilePath As String = OpenFileDialog1.FileName
            If String.IsNullOrEmpty(strFilePath) = True Then
                Exit Sub
            End If

            ' The text box shows the new path even if opening the database below fails.
            ButtonEdit3.Text = strFilePath

            Dim ipWorkSpace As IFeatureWorkspace       '工作空间
            Dim pPropSet As IPropertySet
            Dim ipTable As ITable                      '数据表
            Dim ipWorkspaceFactory As IWorkspaceFactory
            Dim ipWs As IWorkspace

            ' The Access workspace factory locates the .mdb file through the DATABASE property.
            pPropSet = New PropertySet
            pPropSet.SetProperty("DATABASE", strFilePath)

            ipWorkspaceFactory = New AccessWorkspaceFactory

            Try
                ipWs = ipWorkspaceFactory.Open(pPropSet, 0)
            Catch ex As Exception
                ' Clearing all three fields stops a previously picked template's workspace and
                ' table from staying paired with this failed pick.
                pConvert.m_ipExtend = Nothing
                pConvert.m_ipTable = Nothing
                pConvert.m_strTable = ""

                MsgBox("打开数据库出错！", MsgBoxStyle.Information, "提示")
                Exit Sub
            End Try

            ipWorkSpace = CType(ipWs, IFeatureWorkspace)
            Try
                ' A template is accepted only if it contains a table named ExtendAttribute.
                ipTable = ipWorkSpace.OpenTable("ExtendAttribute")
            Catch ex As Exception
                pConvert.m_ipExtend = Nothing
                pConvert.m_ipTable = Nothing
                pConvert.m_strTable = ""

                MsgBox("打开扩展属性表错误,请检查转换模板数据库！", MsgBoxStyle.Information, "提示")
                Exit Sub
            End Try

            '保存模板文件中扩展属性表信息
            pConvert.m_ipExtend = ipWs
            ' This is reached only after both opens succeed, so the workspace, table and path are
            ' always set together.
            pConvert.m_ipTable = ipTable
            pConvert.m_strTable = strFilePath

        Catch ex As Exception

        End Try
    End Sub
End Class
