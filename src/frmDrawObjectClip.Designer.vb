<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmDrawObjectClip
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDrawObjectClip))
        Me.WizardControl1 = New WizardBase.WizardControl()
        Me.IntermediateStep1 = New WizardBase.IntermediateStep()
        Me.lstReport = New System.Windows.Forms.ListBox()
        Me.cmdAllOut1 = New System.Windows.Forms.Button()
        Me.cmdOneOut1 = New System.Windows.Forms.Button()
        Me.cmdAllIn1 = New System.Windows.Forms.Button()
        Me.cmdOneIn1 = New System.Windows.Forms.Button()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.IntermediateStep2 = New WizardBase.IntermediateStep()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.chbFeatureUnion = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtScale = New System.Windows.Forms.TextBox()
        Me.chkScale = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtYMax = New System.Windows.Forms.TextBox()
        Me.txtXMax = New System.Windows.Forms.TextBox()
        Me.txtYMin = New System.Windows.Forms.TextBox()
        Me.txtXMin = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.IntermediateStep3 = New WizardBase.IntermediateStep()
        Me.GBoxDXF = New System.Windows.Forms.GroupBox()
        Me.optOut = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.optFileDXF = New System.Windows.Forms.RadioButton()
        Me.tbUpdateProjectName = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.OptionUpdate = New System.Windows.Forms.RadioButton()
        Me.OptionOutput = New System.Windows.Forms.RadioButton()
        Me.optCut = New System.Windows.Forms.RadioButton()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.optFileGDB = New System.Windows.Forms.RadioButton()
        Me.optMDB = New System.Windows.Forms.RadioButton()
        Me.optSHP = New System.Windows.Forms.RadioButton()
        Me.IntermediateStep4 = New WizardBase.IntermediateStep()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.txtImageFileName = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.txtXStep = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.IntermediateStep5 = New WizardBase.IntermediateStep()
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar()
        Me.lbLayerMessage = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lbMainMessage = New System.Windows.Forms.Label()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.IntermediateStep1.SuspendLayout()
        Me.IntermediateStep2.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.IntermediateStep3.SuspendLayout()
        Me.GBoxDXF.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.IntermediateStep4.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.IntermediateStep5.SuspendLayout()
        Me.SuspendLayout()
        '
        'WizardControl1
        '
        Me.WizardControl1.BackButtonEnabled = True
        Me.WizardControl1.BackButtonText = "< 上一步"
        Me.WizardControl1.BackButtonVisible = True
        Me.WizardControl1.CancelButtonEnabled = True
        Me.WizardControl1.CancelButtonText = "关闭"
        Me.WizardControl1.CancelButtonVisible = True
        Me.WizardControl1.FinishButtonText = "完成"
        Me.WizardControl1.HelpButtonEnabled = True
        Me.WizardControl1.HelpButtonText = "帮助"
        Me.WizardControl1.HelpButtonVisible = False
        Me.WizardControl1.Location = New System.Drawing.Point(0, 0)
        Me.WizardControl1.Name = "WizardControl1"
        Me.WizardControl1.NextButtonEnabled = True
        Me.WizardControl1.NextButtonText = "下一步 >"
        Me.WizardControl1.NextButtonVisible = True
        Me.WizardControl1.Size = New System.Drawing.Size(544, 349)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep1)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep2)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep3)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep4)
        Me.WizardControl1.WizardSteps.Add(Me.IntermediateStep5)
        '
        'IntermediateStep1
        '
        Me.IntermediateStep1.BindingImage = CType(resources.GetObject("IntermediateStep1.BindingImage"), System.Drawing.Image)
        Me.IntermediateStep1.Controls.Add(Me.lstReport)
        Me.IntermediateStep1.Controls.Add(Me.cmdAllOut1)
        Me.IntermediateStep1.Controls.Add(Me.cmdOneOut1)
        Me.IntermediateStep1.Controls.Add(Me.cmdAllIn1)
        Me.IntermediateStep1.Controls.Add(Me.cmdOneIn1)
        Me.IntermediateStep1.Controls.Add(Me.ListBox2)
        Me.IntermediateStep1.Controls.Add(Me.Label2)
        Me.IntermediateStep1.Controls.Add(Me.Label1)
        Me.IntermediateStep1.Controls.Add(Me.ListBox1)
        Me.IntermediateStep1.Name = "IntermediateStep1"
        Me.IntermediateStep1.Subtitle = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "从可选的图层列表中选择要输出的图层，然后单击""下一步""。"
        Me.IntermediateStep1.SubtitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.IntermediateStep1.Title = "输出图层选择"
        Me.IntermediateStep1.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        '
        'lstReport
        '
        Me.lstReport.FormattingEnabled = True
        Me.lstReport.ItemHeight = 12
        Me.lstReport.Location = New System.Drawing.Point(408, 159)
        Me.lstReport.Name = "lstReport"
        Me.lstReport.Size = New System.Drawing.Size(42, 40)
        Me.lstReport.TabIndex = 8
        Me.lstReport.Visible = False
        '
        'cmdAllOut1
        '
        Me.cmdAllOut1.Enabled = False
        Me.cmdAllOut1.Location = New System.Drawing.Point(413, 248)
        Me.cmdAllOut1.Name = "cmdAllOut1"
        Me.cmdAllOut1.Size = New System.Drawing.Size(28, 23)
        Me.cmdAllOut1.TabIndex = 7
        Me.cmdAllOut1.Text = "<<"
        Me.cmdAllOut1.UseVisualStyleBackColor = True
        '
        'cmdOneOut1
        '
        Me.cmdOneOut1.Enabled = False
        Me.cmdOneOut1.Location = New System.Drawing.Point(413, 219)
        Me.cmdOneOut1.Name = "cmdOneOut1"
        Me.cmdOneOut1.Size = New System.Drawing.Size(28, 23)
        Me.cmdOneOut1.TabIndex = 6
        Me.cmdOneOut1.Text = "<"
        Me.cmdOneOut1.UseVisualStyleBackColor = True
        '
        'cmdAllIn1
        '
        Me.cmdAllIn1.Location = New System.Drawing.Point(413, 119)
        Me.cmdAllIn1.Name = "cmdAllIn1"
        Me.cmdAllIn1.Size = New System.Drawing.Size(28, 23)
        Me.cmdAllIn1.TabIndex = 5
        Me.cmdAllIn1.Text = ">>"
        Me.cmdAllIn1.UseVisualStyleBackColor = True
        '
        'cmdOneIn1
        '
        Me.cmdOneIn1.Enabled = False
        Me.cmdOneIn1.Location = New System.Drawing.Point(413, 91)
        Me.cmdOneIn1.Name = "cmdOneIn1"
        Me.cmdOneIn1.Size = New System.Drawing.Size(28, 23)
        Me.cmdOneIn1.TabIndex = 4
        Me.cmdOneIn1.Text = ">"
        Me.cmdOneIn1.UseVisualStyleBackColor = True
        '
        'ListBox2
        '
        Me.ListBox2.FormattingEnabled = True
        Me.ListBox2.ItemHeight = 12
        Me.ListBox2.Location = New System.Drawing.Point(20, 219)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBox2.Size = New System.Drawing.Size(383, 88)
        Me.ListBox2.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.ListBox2, "双击一个图层可以进行查询选择")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(22, 200)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "输出图层列表："
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "可选图层列表："
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 12
        Me.ListBox1.Location = New System.Drawing.Point(20, 91)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBox1.Size = New System.Drawing.Size(383, 100)
        Me.ListBox1.TabIndex = 0
        '
        'IntermediateStep2
        '
        Me.IntermediateStep2.BindingImage = CType(resources.GetObject("IntermediateStep2.BindingImage"), System.Drawing.Image)
        Me.IntermediateStep2.Controls.Add(Me.GroupBox5)
        Me.IntermediateStep2.Controls.Add(Me.Label16)
        Me.IntermediateStep2.Controls.Add(Me.txtScale)
        Me.IntermediateStep2.Controls.Add(Me.chkScale)
        Me.IntermediateStep2.Controls.Add(Me.GroupBox1)
        Me.IntermediateStep2.Controls.Add(Me.Label4)
        Me.IntermediateStep2.Controls.Add(Me.Label3)
        Me.IntermediateStep2.Name = "IntermediateStep2"
        Me.IntermediateStep2.Subtitle = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "显示输出数据的坐标系统、范围。可以设置数据外扩等。然后按""下一步""继续。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.IntermediateStep2.SubtitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.IntermediateStep2.Title = "当前输出范围"
        Me.IntermediateStep2.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.chbFeatureUnion)
        Me.GroupBox5.Location = New System.Drawing.Point(350, 247)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(71, 32)
        Me.GroupBox5.TabIndex = 7
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "GroupBox5"
        Me.GroupBox5.Visible = False
        '
        'chbFeatureUnion
        '
        Me.chbFeatureUnion.Location = New System.Drawing.Point(22, 18)
        Me.chbFeatureUnion.Name = "chbFeatureUnion"
        Me.chbFeatureUnion.Size = New System.Drawing.Size(114, 35)
        Me.chbFeatureUnion.TabIndex = 6
        Me.chbFeatureUnion.Text = "有多个裁切对象，最终数据输出到一个（仅对矢量数据输出）"
        Me.chbFeatureUnion.UseVisualStyleBackColor = True
        Me.chbFeatureUnion.Visible = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(223, 247)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(47, 12)
        Me.Label16.TabIndex = 5
        Me.Label16.Text = "Label16"
        '
        'txtScale
        '
        Me.txtScale.Location = New System.Drawing.Point(116, 244)
        Me.txtScale.Name = "txtScale"
        Me.txtScale.Size = New System.Drawing.Size(100, 21)
        Me.txtScale.TabIndex = 4
        Me.txtScale.Text = "0"
        '
        'chkScale
        '
        Me.chkScale.AutoSize = True
        Me.chkScale.Location = New System.Drawing.Point(31, 246)
        Me.chkScale.Name = "chkScale"
        Me.chkScale.Size = New System.Drawing.Size(72, 16)
        Me.chkScale.TabIndex = 3
        Me.chkScale.Text = "数据外扩"
        Me.chkScale.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtYMax)
        Me.GroupBox1.Controls.Add(Me.txtXMax)
        Me.GroupBox1.Controls.Add(Me.txtYMin)
        Me.GroupBox1.Controls.Add(Me.txtXMin)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Location = New System.Drawing.Point(25, 125)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(421, 85)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "坐标范围"
        '
        'txtYMax
        '
        Me.txtYMax.Location = New System.Drawing.Point(284, 52)
        Me.txtYMax.Name = "txtYMax"
        Me.txtYMax.ReadOnly = True
        Me.txtYMax.Size = New System.Drawing.Size(100, 21)
        Me.txtYMax.TabIndex = 7
        '
        'txtXMax
        '
        Me.txtXMax.Location = New System.Drawing.Point(284, 23)
        Me.txtXMax.Name = "txtXMax"
        Me.txtXMax.ReadOnly = True
        Me.txtXMax.Size = New System.Drawing.Size(100, 21)
        Me.txtXMax.TabIndex = 6
        '
        'txtYMin
        '
        Me.txtYMin.Location = New System.Drawing.Point(85, 51)
        Me.txtYMin.Name = "txtYMin"
        Me.txtYMin.ReadOnly = True
        Me.txtYMin.Size = New System.Drawing.Size(100, 21)
        Me.txtYMin.TabIndex = 5
        '
        'txtXMin
        '
        Me.txtXMin.Location = New System.Drawing.Point(85, 23)
        Me.txtXMin.Name = "txtXMin"
        Me.txtXMin.ReadOnly = True
        Me.txtXMin.Size = New System.Drawing.Size(100, 21)
        Me.txtXMin.TabIndex = 4
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(234, 55)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(47, 12)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "YMax  ="
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(234, 26)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(47, 12)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "XMax  ="
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(23, 52)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(47, 12)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "YMin  ="
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(23, 26)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(47, 12)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "XMin  ="
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(46, 104)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 12)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Label4"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(29, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(101, 12)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "输出的坐标系统："
        '
        'IntermediateStep3
        '
        Me.IntermediateStep3.BindingImage = CType(resources.GetObject("IntermediateStep3.BindingImage"), System.Drawing.Image)
        Me.IntermediateStep3.Controls.Add(Me.GBoxDXF)
        Me.IntermediateStep3.Controls.Add(Me.Button5)
        Me.IntermediateStep3.Controls.Add(Me.TextBox1)
        Me.IntermediateStep3.Controls.Add(Me.Label9)
        Me.IntermediateStep3.Controls.Add(Me.GroupBox2)
        Me.IntermediateStep3.Name = "IntermediateStep3"
        Me.IntermediateStep3.Subtitle = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "选择输出矢量文件的格式和输出文件名。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.IntermediateStep3.SubtitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.IntermediateStep3.Title = "矢量数据输出设置"
        Me.IntermediateStep3.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        '
        'GBoxDXF
        '
        Me.GBoxDXF.Controls.Add(Me.optOut)
        Me.GBoxDXF.Controls.Add(Me.GroupBox3)
        Me.GBoxDXF.Controls.Add(Me.optCut)
        Me.GBoxDXF.Enabled = False
        Me.GBoxDXF.Location = New System.Drawing.Point(203, 196)
        Me.GBoxDXF.Name = "GBoxDXF"
        Me.GBoxDXF.Size = New System.Drawing.Size(114, 32)
        Me.GBoxDXF.TabIndex = 10
        Me.GBoxDXF.TabStop = False
        Me.GBoxDXF.Visible = False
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
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.optFileDXF)
        Me.GroupBox3.Controls.Add(Me.tbUpdateProjectName)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.OptionUpdate)
        Me.GroupBox3.Controls.Add(Me.OptionOutput)
        Me.GroupBox3.Location = New System.Drawing.Point(7, 10)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(96, 28)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "输出目标选项"
        Me.GroupBox3.Visible = False
        '
        'optFileDXF
        '
        Me.optFileDXF.AutoSize = True
        Me.optFileDXF.Location = New System.Drawing.Point(6, 6)
        Me.optFileDXF.Name = "optFileDXF"
        Me.optFileDXF.Size = New System.Drawing.Size(107, 16)
        Me.optFileDXF.TabIndex = 9
        Me.optFileDXF.Text = "DXF文件(*.dxf)"
        Me.optFileDXF.UseVisualStyleBackColor = True
        Me.optFileDXF.Visible = False
        '
        'tbUpdateProjectName
        '
        Me.tbUpdateProjectName.Enabled = False
        Me.tbUpdateProjectName.Location = New System.Drawing.Point(111, 68)
        Me.tbUpdateProjectName.Name = "tbUpdateProjectName"
        Me.tbUpdateProjectName.Size = New System.Drawing.Size(76, 21)
        Me.tbUpdateProjectName.TabIndex = 5
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Enabled = False
        Me.Label11.Location = New System.Drawing.Point(38, 72)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(77, 12)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "更新工程名："
        '
        'OptionUpdate
        '
        Me.OptionUpdate.AutoSize = True
        Me.OptionUpdate.Location = New System.Drawing.Point(22, 46)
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
        Me.OptionOutput.Location = New System.Drawing.Point(22, 21)
        Me.OptionOutput.Name = "OptionOutput"
        Me.OptionOutput.Size = New System.Drawing.Size(95, 16)
        Me.OptionOutput.TabIndex = 0
        Me.OptionOutput.TabStop = True
        Me.OptionOutput.Text = "输出用于分发"
        Me.OptionOutput.UseVisualStyleBackColor = True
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
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Location = New System.Drawing.Point(385, 251)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(57, 23)
        Me.Button5.TabIndex = 4
        Me.Button5.Text = "选择..."
        Me.Button5.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(18, 251)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(348, 21)
        Me.TextBox1.TabIndex = 3
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(16, 213)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(161, 12)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "输入要输出文件的路径名称："
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.optFileGDB)
        Me.GroupBox2.Controls.Add(Me.optMDB)
        Me.GroupBox2.Controls.Add(Me.optSHP)
        Me.GroupBox2.Location = New System.Drawing.Point(18, 70)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(424, 120)
        Me.GroupBox2.TabIndex = 0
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
        'IntermediateStep4
        '
        Me.IntermediateStep4.BindingImage = CType(resources.GetObject("IntermediateStep4.BindingImage"), System.Drawing.Image)
        Me.IntermediateStep4.Controls.Add(Me.Button6)
        Me.IntermediateStep4.Controls.Add(Me.txtImageFileName)
        Me.IntermediateStep4.Controls.Add(Me.Label15)
        Me.IntermediateStep4.Controls.Add(Me.GroupBox4)
        Me.IntermediateStep4.Controls.Add(Me.ComboBox1)
        Me.IntermediateStep4.Controls.Add(Me.Label10)
        Me.IntermediateStep4.Name = "IntermediateStep4"
        Me.IntermediateStep4.Subtitle = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "选择输出图像的文件格式、分辨率大小和输出文件名等。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.IntermediateStep4.SubtitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.IntermediateStep4.Title = "栅格图像输出选项"
        Me.IntermediateStep4.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        '
        'Button6
        '
        Me.Button6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.Location = New System.Drawing.Point(375, 253)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(57, 23)
        Me.Button6.TabIndex = 10
        Me.Button6.Text = "选择..."
        Me.Button6.UseVisualStyleBackColor = True
        '
        'txtImageFileName
        '
        Me.txtImageFileName.Location = New System.Drawing.Point(18, 253)
        Me.txtImageFileName.Name = "txtImageFileName"
        Me.txtImageFileName.ReadOnly = True
        Me.txtImageFileName.Size = New System.Drawing.Size(345, 21)
        Me.txtImageFileName.TabIndex = 9
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(16, 215)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(137, 12)
        Me.Label15.TabIndex = 8
        Me.Label15.Text = "输入要输出的图像目录："
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.txtXStep)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Location = New System.Drawing.Point(18, 117)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(414, 72)
        Me.GroupBox4.TabIndex = 7
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "地面分辨率"
        '
        'txtXStep
        '
        Me.txtXStep.Location = New System.Drawing.Point(123, 32)
        Me.txtXStep.Name = "txtXStep"
        Me.txtXStep.Size = New System.Drawing.Size(143, 21)
        Me.txtXStep.TabIndex = 7
        Me.txtXStep.Text = "255"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(12, 35)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(101, 12)
        Me.Label13.TabIndex = 6
        Me.Label13.Text = "新的地面分辨率："
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"TIFF格式", "GRID格式", "IMAGINE的IMG格式"})
        Me.ComboBox1.Location = New System.Drawing.Point(139, 81)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(145, 20)
        Me.ComboBox1.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(16, 84)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(89, 12)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "输出文件类型："
        '
        'IntermediateStep5
        '
        Me.IntermediateStep5.BindingImage = CType(resources.GetObject("IntermediateStep5.BindingImage"), System.Drawing.Image)
        Me.IntermediateStep5.Controls.Add(Me.ProgressBar2)
        Me.IntermediateStep5.Controls.Add(Me.lbLayerMessage)
        Me.IntermediateStep5.Controls.Add(Me.ProgressBar1)
        Me.IntermediateStep5.Controls.Add(Me.lbMainMessage)
        Me.IntermediateStep5.Name = "IntermediateStep5"
        Me.IntermediateStep5.Subtitle = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "按""完成""开始按照刚才您设的选项从数据库中提取数据。"
        Me.IntermediateStep5.SubtitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.IntermediateStep5.Title = "完成设置"
        Me.IntermediateStep5.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(33, 204)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(389, 21)
        Me.ProgressBar2.TabIndex = 6
        '
        'lbLayerMessage
        '
        Me.lbLayerMessage.AutoSize = True
        Me.lbLayerMessage.Location = New System.Drawing.Point(32, 179)
        Me.lbLayerMessage.Name = "lbLayerMessage"
        Me.lbLayerMessage.Size = New System.Drawing.Size(65, 12)
        Me.lbLayerMessage.TabIndex = 5
        Me.lbLayerMessage.Text = "总的进度："
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(33, 134)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(389, 21)
        Me.ProgressBar1.TabIndex = 1
        '
        'lbMainMessage
        '
        Me.lbMainMessage.AutoSize = True
        Me.lbMainMessage.Location = New System.Drawing.Point(32, 105)
        Me.lbMainMessage.Name = "lbMainMessage"
        Me.lbMainMessage.Size = New System.Drawing.Size(65, 12)
        Me.lbMainMessage.TabIndex = 0
        Me.lbMainMessage.Text = "总的进度："
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "ACCESS数据库文件(*.MDB)|*.mdb"
        Me.OpenFileDialog1.Title = "选择输出DXF的模版文件"
        '
        'frmDrawObjectClip
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(545, 347)
        Me.Controls.Add(Me.WizardControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDrawObjectClip"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "空间数据提取 "
        Me.IntermediateStep1.ResumeLayout(False)
        Me.IntermediateStep1.PerformLayout()
        Me.IntermediateStep2.ResumeLayout(False)
        Me.IntermediateStep2.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.IntermediateStep3.ResumeLayout(False)
        Me.IntermediateStep3.PerformLayout()
        Me.GBoxDXF.ResumeLayout(False)
        Me.GBoxDXF.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.IntermediateStep4.ResumeLayout(False)
        Me.IntermediateStep4.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.IntermediateStep5.ResumeLayout(False)
        Me.IntermediateStep5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents WizardControl1 As WizardBase.WizardControl
    Friend WithEvents IntermediateStep1 As WizardBase.IntermediateStep
    Friend WithEvents IntermediateStep2 As WizardBase.IntermediateStep
    Friend WithEvents IntermediateStep3 As WizardBase.IntermediateStep
    Friend WithEvents cmdOneIn1 As System.Windows.Forms.Button
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents cmdAllOut1 As System.Windows.Forms.Button
    Friend WithEvents cmdOneOut1 As System.Windows.Forms.Button
    Friend WithEvents cmdAllIn1 As System.Windows.Forms.Button
    Friend WithEvents txtScale As System.Windows.Forms.TextBox
    Friend WithEvents chkScale As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtYMax As System.Windows.Forms.TextBox
    Friend WithEvents txtXMax As System.Windows.Forms.TextBox
    Friend WithEvents txtYMin As System.Windows.Forms.TextBox
    Friend WithEvents txtXMin As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents OptionUpdate As System.Windows.Forms.RadioButton
    Friend WithEvents OptionOutput As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents optFileGDB As System.Windows.Forms.RadioButton
    Friend WithEvents optMDB As System.Windows.Forms.RadioButton
    Friend WithEvents optSHP As System.Windows.Forms.RadioButton
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents IntermediateStep4 As WizardBase.IntermediateStep
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents txtXStep As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents txtImageFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents IntermediateStep5 As WizardBase.IntermediateStep
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lbMainMessage As System.Windows.Forms.Label
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents lbLayerMessage As System.Windows.Forms.Label
    Friend WithEvents lstReport As System.Windows.Forms.ListBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents chbFeatureUnion As System.Windows.Forms.CheckBox
    Friend WithEvents tbUpdateProjectName As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents optFileDXF As System.Windows.Forms.RadioButton
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GBoxDXF As System.Windows.Forms.GroupBox
    Friend WithEvents optOut As System.Windows.Forms.RadioButton
    Friend WithEvents optCut As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Private WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
