' A dialog that collects ArcSDE connection settings (server, instance, user, password) and a
' feature dataset name, either typed in or loaded from a text file. Both the OK and test buttons
' first open a workspace through SdeConnect, which stores it in m_pSDEWorkSpace. They then call
' DatasetTest, which reads that field and passes only when the name is non-blank and no dataset of
' that name can be opened. OK hides the form with an OK result so the caller can still read the
' open workspace.
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Public Class frmSDEParam
    ''' <summary>
    ''' Assigned by SdeConnect and read by DatasetTest, so a connection must be made before any
    ''' dataset check.
    ''' </summary>
    Public m_pSDEWorkSpace As IFeatureWorkspace

    Public Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub

    Public Sub New(ByVal pSR As ISpatialReference)
        Me.New()

    End Sub

    ''' <summary>
    ''' Hide rather than Close keeps the form, and the workspace in its field, available to the
    ''' caller after the dialog returns.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim bSDE As Boolean
        Dim sFC As String

        bSDE = SdeConnect()
        If Not bSDE Then
            MessageBox.Show("SDE测试连接错误", "信息", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        sFC = txtFDName.Text
        ' DatasetTest reports an existing dataset itself, so no message is needed here; a blank
        ' name also fails, but with no message.
        If Not DatasetTest(sFC) Then
            Return
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim bSDE As Boolean
        Dim sFC As String

        bSDE = SdeConnect()
        If Not bSDE Then
            MsgBox("SDE测试连接错误。", MsgBoxStyle.Information, "信息")
            Return
        End If
        MsgBox("SDE测试连接成功！", MsgBoxStyle.Information, "信息")

        sFC = txtFDName.Text
        If Not DatasetTest(sFC) Then
            Return
        End If
        ' Reached only when the dataset check passes; on other paths the test leaves the opened
        ' workspace in the field.
        m_pSDEWorkSpace = Nothing
    End Sub

    Private Sub btnLoadParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadParam.Click
        Try
            OpenFileDialog1.FileName = ""

            OpenFileDialog1.Filter = "Text files (*.txt)|*.txt"
            If Windows.Forms.DialogResult.Cancel = OpenFileDialog1.ShowDialog() Then Exit Sub

            Dim sFileName As String = OpenFileDialog1.FileName
            ' The file is read one value per line in this order: server, instance, user, password,
            ' dataset name; a line past the end of the file gives an empty box.
            Dim MyReader As System.IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(sFileName)

            txtSDEServer.Text = MyReader.ReadLine
            txtSDEINSTANCE.Text = MyReader.ReadLine
            txtSDEUser.Text = MyReader.ReadLine
            txtSdePW.Text = MyReader.ReadLine
            txtFDName.Text = MyReader.ReadLine

            MyReader.Close()
        Catch ex As Exception
            MessageBox.Show("读取参数文件错误：" & ex.Message, "信息", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Function SdeConnect() As Boolean
        Try
            Dim bDetect As Boolean = False
            Dim pPropertySet As PropertySet = New PropertySet
            bDetect = False

            Dim instance As String
            Dim password As String
            Dim server As String
            Dim user As String
            Dim strVersion As String
            Dim sdeWorkspaceFactory As IWorkspaceFactory

            server = Trim(txtSDEServer.Text)
            instance = Trim(txtSDEINSTANCE.Text)
            user = Trim(txtSDEUser.Text)
            password = Trim(txtSdePW.Text)

            ' Any blank field skips the open attempt and makes the function return False.
            If server = "" Or instance = "" Or user = "" Or password = "" Then GoTo errHandle

            pPropertySet.SetProperty("USER", user)
            pPropertySet.SetProperty("SERVER", server)
            pPropertySet.SetProperty("INSTANCE", instance)
            pPropertySet.SetProperty("PASSWORD", password)

            ' For example, user "sde" in any case gets version "DEFAULT", while user "gis" gets
            ' "SDE.DEFAULT".
            If UCase(user) = "SDE" Then
                strVersion = "DEFAULT"
            Else
                strVersion = "SDE" & "." & "DEFAULT"
            End If
            pPropertySet.SetProperty("VERSION", strVersion)

            sdeWorkspaceFactory = New SdeWorkspaceFactory

            ' A failed open raises an exception, which the Catch below turns into a False result.
            m_pSDEWorkSpace = CType(sdeWorkspaceFactory.Open(pPropertySet, 0), IFeatureWorkspace)

            If m_pSDEWorkSpace Is Nothing Then
                SdeConnect = False
            Else
                SdeConnect = True
            End If

            Exit Function

errHandle:
            SdeConnect = False

            Exit Function
        Catch ex As Exception
            SdeConnect = False
        End Try
    End Function

    Private Function DatasetTest(ByVal sFeatureDatasetName As String) As Boolean
        Dim pFeatureDataset As IFeatureDataset
        DatasetTest = False

        ' A blank or whitespace-only name leaves the result False.
        If Len(Trim(sFeatureDatasetName)) > 0 Then
            pFeatureDataset = Nothing

            ' Any error here, such as the dataset not existing, is swallowed and leaves
            ' pFeatureDataset as Nothing, which counts as a pass.
            Try
                pFeatureDataset = m_pSDEWorkSpace.OpenFeatureDataset(sFeatureDatasetName)
            Catch ex As Exception

            End Try

            If Not pFeatureDataset Is Nothing Then
                MessageBox.Show(sFeatureDatasetName & " 要素集已存在。", "信息", MessageBoxButtons.OK, MessageBoxIcon.Error)
                DatasetTest = False
                Exit Function
            Else
                DatasetTest = True
            End If
        End If

    End Function
End Class
