<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectedObjectClip
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectedObjectClip))
        Me.WizardControl1 = New WizardBase.WizardControl
        Me.IntermediateStep0 = New WizardBase.StartStep
        Me.LayerOutType3 = New System.Windows.Forms.RadioButton
        Me.LayerOutType2 = New System.Windows.Forms.RadioButton
        Me.LayerOutType1 = New System.Windows.Forms.RadioButton
        Me.IntermediateStep1 = New WizardBase.IntermediateStep
        Me.cmdAllOut1 = New System.Windows.Forms.Button
        Me.cmdOneOut1 = New System.Windows.Forms.Button
        Me.cmdAllIn1 = New System.Windows.Forms.Button
        Me.cmdOneIn1 = New System.Windows.Forms.Button
        Me.ListBox2 = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.IntermediateStep2 = New WizardBase.IntermediateStep
        Me.GBoxDXF = New System.Windows.Forms.GroupBox
        Me.optFileDXF = New System.Windows.Forms.RadioButton
        Me.optOut = New System.Windows.Forms.RadioButton
        Me.optCut = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.optFileGDB = New System.Windows.Forms.RadioButton
        Me.optMDB = New System.Windows.Forms.RadioButton
        Me.optSHP = New System.Windows.Forms.RadioButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.OptionUpdate = New System.Windows.Forms.RadioButton
        Me.OptionOutput = New System.Windows.Forms.RadioButton
        Me.Button5 = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.IntermediateStep3 = New WizardBase.IntermediateStep
        Me.lstReport = New System.Windows.Forms.ListBox
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar
        Me.lbLayerMessage = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lbMainMessage = New System.Windows.Forms.Label
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.IntermediateStep4 = New WizardBase.IntermediateStep
        Me.IntermediateStep0.SuspendLayout()
        Me.IntermediateStep1.SuspendLayout()
        Me.IntermediateStep2.SuspendLayout()
        Me.GBoxDXF.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.IntermediateStep3.SuspendLayout()
        Me.SuspendLayout()
        '
        'WizardControl1
        '
        Me.WizardControl1.BackButtonEnabled = True
        Me.WizardControl1.BackButtonText = "< 上一步"
        Me.WizardControl1.BackButtonVisible = True
        Me.WizardControl1.CancelButtonEnabled = True
        Me.WizardControl1.CancelButtonText = "取消"
        Me.WizardControl1.CancelButtonVisible = True
        Me.WizardControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WizardControl1.FinishButtonText = "完成"
        Me.WizardControl1.HelpButtonEnabled = True
        Me.WizardControl1.HelpButtonText = "帮助"
        Me.WizardControl1.HelpButtonVisible = True
        Me.WizardControl1.Location = New System.Drawing.Point(0, 0)
        Me.WizardControl1.Name = "WizardControl1"
        Me.WizardControl1.NextButtonEnabled = True
        Me.WizardControl1.NextButtonText = "下一步 >"
        Me.WizardControl1.NextButtonVisible = True
        Me.WizardControl1.Size = New System.Drawing.Size(476, 367)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep0)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep1)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep2)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep3)
        '
        'IntermediateStep0
        '
        Me.IntermediateStep0.BindingImage = CType(resources.GetObject("IntermediateStep0.BindingImage"), System.Drawing.Image)
        Me.IntermediateStep0.Controls.Add(Me.LayerOutType3)
        Me.IntermediateStep0.Controls.Add(Me.LayerOutType2)
        Me.IntermediateStep0.Controls.Add(Me.LayerOutType1)
        Me.IntermediateStep0.Icon = CType(resources.GetObject("IntermediateStep0.Icon"), System.Drawing.Image)
        Me.IntermediateStep0.LeftPanelBackColor = System.Drawing.SystemColors.ControlText
        Me.IntermediateStep0.Name = "IntermediateStep0"
        Me.IntermediateStep0.SubtitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.IntermediateStep0.Title = "Welcome to the DemoWizard."
        Me.IntermediateStep0.TitleFont = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold)
        '
        'LayerOutType3
        '
        Me.LayerOutType3.AutoSize = True
        Me.LayerOutType3.Location = New System.Drawing.Point(199, 186)
        Me.LayerOutType3.Name = "LayerOutType3"
        Me.LayerOutType3.Size = New System.Drawing.Size(95, 16)
        Me.LayerOutType3.TabIndex = 0
        Me.LayerOutType3.TabStop = True
        Me.LayerOutType3.Text = "输出当前范围"
        Me.LayerOutType3.UseVisualStyleBackColor = True
        '
        'LayerOutType2
        '
        Me.LayerOutType2.AutoSize = True
        Me.LayerOutType2.Location = New System.Drawing.Point(199, 129)
        Me.LayerOutType2.Name = "LayerOutType2"
        Me.LayerOutType2.Size = New System.Drawing.Size(95, 16)
        Me.LayerOutType2.TabIndex = 0
        Me.LayerOutType2.TabStop = True
        Me.LayerOutType2.Text = "输出选中区域"
        Me.LayerOutType2.UseVisualStyleBackColor = True
        '
        'LayerOutType1
        '
        Me.LayerOutType1.AutoSize = True
        Me.LayerOutType1.Location = New System.Drawing.Point(199, 72)
        Me.LayerOutType1.Name = "LayerOutType1"
        Me.LayerOutType1.Size = New System.Drawing.Size(95, 16)
        Me.LayerOutType1.TabIndex = 0
        Me.LayerOutType1.TabStop = True
        Me.LayerOutType1.Text = "输出整个屏幕"
        Me.LayerOutType1.UseVisualStyleBackColor = True
        '
        'IntermediateStep1
        '
        Me.IntermediateStep1.BindingImage = CType(resources.GetObject("IntermediateStep1.BindingImage"), System.Drawing.Image)
        Me.IntermediateStep1.Controls.Add(Me.cmdAllOut1)
        Me.IntermediateStep1.Controls.Add(Me.cmdOneOut1)
        Me.IntermediateStep1.Controls.Add(Me.cmdAllIn1)
        Me.IntermediateStep1.Controls.Add(Me.cmdOneIn1)
        Me.IntermediateStep1.Controls.Add(Me.ListBox2)
        Me.IntermediateStep1.Controls.Add(Me.Label2)
        Me.IntermediateStep1.Controls.Add(Me.Label1)
        Me.IntermediateStep1.Controls.Add(Me.ListBox1)
        Me.IntermediateStep1.Name = "IntermediateStep1"
        Me.IntermediateStep1.Subtitle = vbNewLine & "从可选的图层列表中选择要输出的图层，然后单击""下一步""。"
        Me.IntermediateStep1.SubtitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.IntermediateStep1.Title = "输出图层选择"
        Me.IntermediateStep1.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        '
        'cmdAllOut1
        '
        Me.cmdAllOut1.Enabled = False
        Me.cmdAllOut1.Location = New System.Drawing.Point(414, 252)
        Me.cmdAllOut1.Name = "cmdAllOut1"
        Me.cmdAllOut1.Size = New System.Drawing.Size(28, 23)
        Me.cmdAllOut1.TabIndex = 15
        Me.cmdAllOut1.Text = "<<"
        Me.cmdAllOut1.UseVisualStyleBackColor = True
        '
        'cmdOneOut1
        '
        Me.cmdOneOut1.Enabled = False
        Me.cmdOneOut1.Location = New System.Drawing.Point(414, 225)
        Me.cmdOneOut1.Name = "cmdOneOut1"
        Me.cmdOneOut1.Size = New System.Drawing.Size(28, 23)
        Me.cmdOneOut1.TabIndex = 14
        Me.cmdOneOut1.Text = "<"
        Me.cmdOneOut1.UseVisualStyleBackColor = True
        '
        'cmdAllIn1
        '
        Me.cmdAllIn1.Location = New System.Drawing.Point(414, 121)
        Me.cmdAllIn1.Name = "cmdAllIn1"
        Me.cmdAllIn1.Size = New System.Drawing.Size(28, 23)
        Me.cmdAllIn1.TabIndex = 13
        Me.cmdAllIn1.Text = ">>"
        Me.cmdAllIn1.UseVisualStyleBackColor = True
        '
        'cmdOneIn1
        '
        Me.cmdOneIn1.Enabled = False
        Me.cmdOneIn1.Location = New System.Drawing.Point(414, 96)
        Me.cmdOneIn1.Name = "cmdOneIn1"
        Me.cmdOneIn1.Size = New System.Drawing.Size(28, 23)
        Me.cmdOneIn1.TabIndex = 12
        Me.cmdOneIn1.Text = ">"
        Me.cmdOneIn1.UseVisualStyleBackColor = True
        '
        'ListBox2
        '
        Me.ListBox2.FormattingEnabled = True
        Me.ListBox2.ItemHeight = 12
        Me.ListBox2.Location = New System.Drawing.Point(11, 224)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBox2.Size = New System.Drawing.Size(390, 88)
        Me.ListBox2.TabIndex = 11
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 204)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 12)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "输出图层列表："
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 69)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 12)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "可选图层列表："
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 12
        Me.ListBox1.Location = New System.Drawing.Point(11, 96)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBox1.Size = New System.Drawing.Size(390, 100)
        Me.ListBox1.TabIndex = 8
        '
        'IntermediateStep2
        '
        Me.IntermediateStep2.BindingImage = CType(resources.GetObject("IntermediateStep2.BindingImage"), System.Drawing.Image)
        Me.IntermediateStep2.Controls.Add(Me.GBoxDXF)
        Me.IntermediateStep2.Controls.Add(Me.GroupBox2)
        Me.IntermediateStep2.Controls.Add(Me.GroupBox3)
        Me.IntermediateStep2.Controls.Add(Me.Button5)
        Me.IntermediateStep2.Controls.Add(Me.TextBox1)
        Me.IntermediateStep2.Controls.Add(Me.Label9)
        Me.IntermediateStep2.Name = "IntermediateStep2"
        Me.IntermediateStep2.Subtitle = vbNewLine & "选择输出矢量文件的格式和输出文件名。"
        Me.IntermediateStep2.SubtitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.IntermediateStep2.Title = "矢量数据输出设置"
        Me.IntermediateStep2.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        '
        'GBoxDXF
        '
        Me.GBoxDXF.Controls.Add(Me.optFileDXF)
        Me.GBoxDXF.Controls.Add(Me.optOut)
        Me.GBoxDXF.Controls.Add(Me.optCut)
        Me.GBoxDXF.Enabled = False
        Me.GBoxDXF.Location = New System.Drawing.Point(375, 236)
        Me.GBoxDXF.Name = "GBoxDXF"
        Me.GBoxDXF.Size = New System.Drawing.Size(48, 33)
        Me.GBoxDXF.TabIndex = 10
        Me.GBoxDXF.TabStop = False
        Me.GBoxDXF.Visible = False
        '
        'optFileDXF
        '
        Me.optFileDXF.AutoSize = True
        Me.optFileDXF.Location = New System.Drawing.Point(17, 8)
        Me.optFileDXF.Name = "optFileDXF"
        Me.optFileDXF.Size = New System.Drawing.Size(107, 16)
        Me.optFileDXF.TabIndex = 9
        Me.optFileDXF.Text = "DXF文件(*.dxf)"
        Me.optFileDXF.UseVisualStyleBackColor = True
        '
        'optOut
        '
        Me.optOut.AutoSize = True
        Me.optOut.Location = New System.Drawing.Point(27, 30)
        Me.optOut.Name = "optOut"
        Me.optOut.Size = New System.Drawing.Size(71, 16)
        Me.optOut.TabIndex = 11
        Me.optOut.Text = "打散输出"
        Me.optOut.UseVisualStyleBackColor = True
        '
        'optCut
        '
        Me.optCut.AutoSize = True
        Me.optCut.Location = New System.Drawing.Point(109, 30)
        Me.optCut.Name = "optCut"
        Me.optCut.Size = New System.Drawing.Size(83, 16)
        Me.optCut.TabIndex = 10
        Me.optCut.Text = "不打散输出"
        Me.optCut.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.optFileGDB)
        Me.GroupBox2.Controls.Add(Me.optMDB)
        Me.GroupBox2.Controls.Add(Me.optSHP)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 89)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(449, 141)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "输出文件选项"
        '
        'optFileGDB
        '
        Me.optFileGDB.AutoSize = True
        Me.optFileGDB.Location = New System.Drawing.Point(11, 83)
        Me.optFileGDB.Name = "optFileGDB"
        Me.optFileGDB.Size = New System.Drawing.Size(161, 16)
        Me.optFileGDB.TabIndex = 2
        Me.optFileGDB.Text = "文件型空间数据库(*.gdb)"
        Me.optFileGDB.UseVisualStyleBackColor = True
        '
        'optMDB
        '
        Me.optMDB.AutoSize = True
        Me.optMDB.Checked = True
        Me.optMDB.Location = New System.Drawing.Point(11, 50)
        Me.optMDB.Name = "optMDB"
        Me.optMDB.Size = New System.Drawing.Size(149, 16)
        Me.optMDB.TabIndex = 1
        Me.optMDB.TabStop = True
        Me.optMDB.Text = "个人空间数据库(*.mdb)"
        Me.optMDB.UseVisualStyleBackColor = True
        '
        'optSHP
        '
        Me.optSHP.AutoSize = True
        Me.optSHP.Location = New System.Drawing.Point(11, 20)
        Me.optSHP.Name = "optSHP"
        Me.optSHP.Size = New System.Drawing.Size(107, 16)
        Me.optSHP.TabIndex = 0
        Me.optSHP.Text = "SHP文件(*.shp)"
        Me.optSHP.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.OptionUpdate)
        Me.GroupBox3.Controls.Add(Me.OptionOutput)
        Me.GroupBox3.Location = New System.Drawing.Point(333, 244)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(20, 25)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "输出目标选项"
        Me.GroupBox3.Visible = False
        '
        'OptionUpdate
        '
        Me.OptionUpdate.AutoSize = True
        Me.OptionUpdate.Location = New System.Drawing.Point(33, 56)
        Me.OptionUpdate.Name = "OptionUpdate"
        Me.OptionUpdate.Size = New System.Drawing.Size(95, 16)
        Me.OptionUpdate.TabIndex = 1
        Me.OptionUpdate.Text = "输出用于更新"
        Me.OptionUpdate.UseVisualStyleBackColor = True
        '
        'OptionOutput
        '
        Me.OptionOutput.AutoSize = True
        Me.OptionOutput.Checked = True
        Me.OptionOutput.Location = New System.Drawing.Point(33, 29)
        Me.OptionOutput.Name = "OptionOutput"
        Me.OptionOutput.Size = New System.Drawing.Size(95, 16)
        Me.OptionOutput.TabIndex = 0
        Me.OptionOutput.TabStop = True
        Me.OptionOutput.Text = "输出用于分发"
        Me.OptionOutput.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Location = New System.Drawing.Point(402, 281)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(57, 23)
        Me.Button5.TabIndex = 8
        Me.Button5.Text = "选择..."
        Me.Button5.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(12, 283)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(384, 21)
        Me.TextBox1.TabIndex = 7
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 268)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(161, 12)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "输入要输出文件的路径名称："
        '
        'IntermediateStep3
        '
        Me.IntermediateStep3.BindingImage = CType(resources.GetObject("IntermediateStep3.BindingImage"), System.Drawing.Image)
        Me.IntermediateStep3.Controls.Add(Me.lstReport)
        Me.IntermediateStep3.Controls.Add(Me.ProgressBar2)
        Me.IntermediateStep3.Controls.Add(Me.lbLayerMessage)
        Me.IntermediateStep3.Controls.Add(Me.ProgressBar1)
        Me.IntermediateStep3.Controls.Add(Me.lbMainMessage)
        Me.IntermediateStep3.Name = "IntermediateStep3"
        Me.IntermediateStep3.Subtitle = vbNewLine & "按""完成""开始按照刚才您设的选项从数据库中提取数据。"
        Me.IntermediateStep3.SubtitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.IntermediateStep3.Title = "完成设置"
        Me.IntermediateStep3.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        '
        'lstReport
        '
        Me.lstReport.FormattingEnabled = True
        Me.lstReport.ItemHeight = 12
        Me.lstReport.Location = New System.Drawing.Point(42, 222)
        Me.lstReport.Name = "lstReport"
        Me.lstReport.Size = New System.Drawing.Size(120, 88)
        Me.lstReport.TabIndex = 52
        Me.lstReport.Visible = False
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(41, 171)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(389, 21)
        Me.ProgressBar2.TabIndex = 10
        '
        'lbLayerMessage
        '
        Me.lbLayerMessage.AutoSize = True
        Me.lbLayerMessage.Location = New System.Drawing.Point(40, 155)
        Me.lbLayerMessage.Name = "lbLayerMessage"
        Me.lbLayerMessage.Size = New System.Drawing.Size(65, 12)
        Me.lbLayerMessage.TabIndex = 9
        Me.lbLayerMessage.Text = "总的进度："
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(41, 110)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(389, 21)
        Me.ProgressBar1.TabIndex = 8
        '
        'lbMainMessage
        '
        Me.lbMainMessage.AutoSize = True
        Me.lbMainMessage.Location = New System.Drawing.Point(40, 94)
        Me.lbMainMessage.Name = "lbMainMessage"
        Me.lbMainMessage.Size = New System.Drawing.Size(65, 12)
        Me.lbMainMessage.TabIndex = 7
        Me.lbMainMessage.Text = "总的进度："
        '
        'IntermediateStep4
        '
        Me.IntermediateStep4.BindingImage = CType(resources.GetObject("IntermediateStep4.BindingImage"), System.Drawing.Image)
        Me.IntermediateStep4.Name = "IntermediateStep4"
        Me.IntermediateStep4.SubtitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.IntermediateStep4.Title = "New WizardControl step."
        Me.IntermediateStep4.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        '
        'frmSelectedObjectClip
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(476, 367)
        Me.Controls.Add(Me.WizardControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectedObjectClip"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "空间数据提取 "
        Me.IntermediateStep0.ResumeLayout(False)
        Me.IntermediateStep0.PerformLayout()
        Me.IntermediateStep1.ResumeLayout(False)
        Me.IntermediateStep1.PerformLayout()
        Me.IntermediateStep2.ResumeLayout(False)
        Me.IntermediateStep2.PerformLayout()
        Me.GBoxDXF.ResumeLayout(False)
        Me.GBoxDXF.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.IntermediateStep3.ResumeLayout(False)
        Me.IntermediateStep3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WizardControl1 As WizardBase.WizardControl
    Friend WithEvents IntermediateStep1 As WizardBase.IntermediateStep
    Friend WithEvents IntermediateStep2 As WizardBase.IntermediateStep
    Friend WithEvents IntermediateStep3 As WizardBase.IntermediateStep
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents lbLayerMessage As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lbMainMessage As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmdAllOut1 As System.Windows.Forms.Button
    Friend WithEvents cmdOneOut1 As System.Windows.Forms.Button
    Friend WithEvents cmdAllIn1 As System.Windows.Forms.Button
    Friend WithEvents cmdOneIn1 As System.Windows.Forms.Button
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents lstReport As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents OptionUpdate As System.Windows.Forms.RadioButton
    Friend WithEvents OptionOutput As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents optFileDXF As System.Windows.Forms.RadioButton
    Friend WithEvents GBoxDXF As System.Windows.Forms.GroupBox
    Friend WithEvents optOut As System.Windows.Forms.RadioButton
    Friend WithEvents optCut As System.Windows.Forms.RadioButton
    Friend WithEvents optFileGDB As System.Windows.Forms.RadioButton
    Friend WithEvents optMDB As System.Windows.Forms.RadioButton
    Friend WithEvents optSHP As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents IntermediateStep0 As WizardBase.StartStep
    Friend WithEvents LayerOutType3 As System.Windows.Forms.RadioButton
    Friend WithEvents LayerOutType2 As System.Windows.Forms.RadioButton
    Friend WithEvents LayerOutType1 As System.Windows.Forms.RadioButton
    Friend WithEvents IntermediateStep4 As WizardBase.IntermediateStep
End Class
