<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmClip2SDEByOutRef
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WizardControl1 = New WizardBase.WizardControl
        Me.IntermediateStep1 = New WizardBase.IntermediateStep
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.ComboBox2 = New System.Windows.Forms.ComboBox
        Me.IntermediateStep2 = New WizardBase.IntermediateStep
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox
        Me.IntermediateStep3 = New WizardBase.IntermediateStep
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.IntermediateStep4 = New WizardBase.IntermediateStep
        Me.lbMainMessage = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lbLayerMessage = New System.Windows.Forms.Label
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar
        Me.lstReport = New System.Windows.Forms.ListBox
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.IntermediateStep1.SuspendLayout()
        Me.IntermediateStep2.SuspendLayout()
        Me.IntermediateStep3.SuspendLayout()
        Me.IntermediateStep4.SuspendLayout()
        Me.SuspendLayout()
        '
        'WizardControl1
        '
        Me.WizardControl1.BackButtonText = "< 上一步"
        Me.WizardControl1.CancelButtonText = "取消"
        Me.WizardControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WizardControl1.FinishButtonText = "完成"
        Me.WizardControl1.HelpButtonVisible = False
        Me.WizardControl1.Name = "WizardControl1"
        Me.WizardControl1.NextButtonText = "下一步 >"
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep1)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep2)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep3)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep4)
        '
        'IntermediateStep1
        '
        Me.IntermediateStep1.Controls.Add(Me.Label1)
        Me.IntermediateStep1.Controls.Add(Me.TextBox2)
        Me.IntermediateStep1.Controls.Add(Me.Button1)
        Me.IntermediateStep1.Controls.Add(Me.Label2)
        Me.IntermediateStep1.Controls.Add(Me.ComboBox2)
        Me.IntermediateStep1.Name = "IntermediateStep1"
        Me.IntermediateStep1.Subtitle = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "请选择外部参考范围图层及要素集命名参考字段，然后单击""下一步""。"
        Me.IntermediateStep1.Title = "外部参考范围图层设置"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(40, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "参考范围图层："
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(40, 79)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(317, 21)
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(363, 79)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(96, 23)
        Me.Button1.Text = "选择..."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(40, 125)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "选择要素集命名参考字段："
        '
        'ComboBox2
        '
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.Location = New System.Drawing.Point(40, 145)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(314, 20)
        '
        'IntermediateStep2
        '
        Me.IntermediateStep2.Controls.Add(Me.CheckedListBox1)
        Me.IntermediateStep2.Name = "IntermediateStep2"
        Me.IntermediateStep2.Subtitle = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "勾选要提取的图层，然后单击""下一步""。"
        Me.IntermediateStep2.Title = "输出图层选择"
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.CheckOnClick = True
        Me.CheckedListBox1.Location = New System.Drawing.Point(40, 60)
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(390, 212)
        '
        'IntermediateStep3
        '
        Me.IntermediateStep3.Controls.Add(Me.Label3)
        Me.IntermediateStep3.Controls.Add(Me.TextBox1)
        Me.IntermediateStep3.Controls.Add(Me.Button2)
        Me.IntermediateStep3.Name = "IntermediateStep3"
        Me.IntermediateStep3.Subtitle = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "设置SDE连接参数和新的要素集名，然后单击""下一步""。"
        Me.IntermediateStep3.Title = "SDE输出设置"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(40, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "SDE服务器 : 要素集名："
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(40, 79)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(317, 21)
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(363, 79)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(96, 23)
        Me.Button2.Text = "设置..."
        '
        'IntermediateStep4
        '
        Me.IntermediateStep4.Controls.Add(Me.lbMainMessage)
        Me.IntermediateStep4.Controls.Add(Me.ProgressBar1)
        Me.IntermediateStep4.Controls.Add(Me.lbLayerMessage)
        Me.IntermediateStep4.Controls.Add(Me.ProgressBar2)
        Me.IntermediateStep4.Controls.Add(Me.lstReport)
        Me.IntermediateStep4.Name = "IntermediateStep4"
        Me.IntermediateStep4.Subtitle = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "按""完成""开始按照刚才您设的选项提取数据到SDE。"
        Me.IntermediateStep4.Title = "完成设置"
        '
        'lbMainMessage
        '
        Me.lbMainMessage.AutoSize = True
        Me.lbMainMessage.Location = New System.Drawing.Point(30, 82)
        Me.lbMainMessage.Name = "lbMainMessage"
        Me.lbMainMessage.Text = "总的进度："
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(31, 97)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(389, 21)
        '
        'lbLayerMessage
        '
        Me.lbLayerMessage.AutoSize = True
        Me.lbLayerMessage.Location = New System.Drawing.Point(32, 133)
        Me.lbLayerMessage.Name = "lbLayerMessage"
        Me.lbLayerMessage.Text = "图层进度："
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(31, 157)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(389, 21)
        '
        'lstReport
        '
        Me.lstReport.Name = "lstReport"
        Me.lstReport.Visible = False
        '
        'frmClip2SDEByOutRef
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(472, 359)
        Me.Controls.Add(Me.WizardControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmClip2SDEByOutRef"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "提取数据供发布系统使用"
        Me.IntermediateStep1.ResumeLayout(False)
        Me.IntermediateStep1.PerformLayout()
        Me.IntermediateStep2.ResumeLayout(False)
        Me.IntermediateStep3.ResumeLayout(False)
        Me.IntermediateStep3.PerformLayout()
        Me.IntermediateStep4.ResumeLayout(False)
        Me.IntermediateStep4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WizardControl1 As WizardBase.WizardControl
    Friend WithEvents IntermediateStep1 As WizardBase.IntermediateStep
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents IntermediateStep2 As WizardBase.IntermediateStep
    Friend WithEvents CheckedListBox1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents IntermediateStep3 As WizardBase.IntermediateStep
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents IntermediateStep4 As WizardBase.IntermediateStep
    Friend WithEvents lbMainMessage As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lbLayerMessage As System.Windows.Forms.Label
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents lstReport As System.Windows.Forms.ListBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
End Class
