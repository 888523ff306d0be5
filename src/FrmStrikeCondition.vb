' Collects a DXF template path, a scale and a field name for a caller. Load preselects a template
' in the application folder and clears the result flag. OK checks all three inputs, copies them
' into the public fields, sets the flag and closes. Cancel closes with the flag False.
Imports DevExpress.XtraEditors.Controls

Public Class FrmStrikeCondition

    ''' <summary>
    ''' True only after OK passes every check, so callers should read the other fields only then.
    ''' </summary>
    Public diaglogResult As Boolean
    Public sDXFPath As String
    Public sScale As String
    Public sCode As String

    Private Sub btnDxf_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles btnDxf.ButtonClick
        Dim sfd As OpenFileDialog = New OpenFileDialog
        sfd.Filter = "dxf文件 (*.dxf) | *.dxf"
        sfd.Title = "选择打散输出dxf模板"
        sfd.ValidateNames = True
        sfd.FileName = "未命名"

        ' The start folder comes from the current path only when one is present.
        If Not btnDxf.Text.Length = 0 Then
            sfd.InitialDirectory = IO.Path.GetDirectoryName(btnDxf.Text)
        End If

        If sfd.ShowDialog() = DialogResult.OK Then
            btnDxf.Text = sfd.FileName
            ' Rough width estimate: a 40-character path at 9 points gives 360, so a narrower box
            ' shows the whole path as a tooltip.
            If btnDxf.Width < btnDxf.Text.Length * btnDxf.Font.SizeInPoints Then
                btnDxf.ToolTip = btnDxf.Text
            Else
                btnDxf.ToolTip = ""
            End If
        End If
    End Sub

    Private Sub FrmStrikeCondition_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim path As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "重庆模板2004.dxf"
        btnDxf.Text = path
        diaglogResult = False
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If btnDxf.Text = "" Then MsgBox("请选择模板位置") : Exit Sub
        ' Upper-casing first makes the check case-insensitive, so "a.Dxf" passes.
        If Not btnDxf.Text.ToUpper.EndsWith(".DXF") Then MsgBox("请确认选择的是DXF文件？") : Exit Sub
        If scaleComboBox.SelectedItem Is Nothing OrElse scaleComboBox.SelectedItem.ToString = "" Then MsgBox("请选择比例尺！") : Exit Sub
        If CodeEdit.SelectedItem Is Nothing OrElse CodeEdit.SelectedItem.ToString = "" Then MsgBox("请选择字段名！") : Exit Sub
        sDXFPath = btnDxf.Text
        sScale = scaleComboBox.SelectedItem.ToString
        sCode = CodeEdit.SelectedItem.ToString

        diaglogResult = True
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        diaglogResult = False
        Me.Close()
    End Sub
End Class
