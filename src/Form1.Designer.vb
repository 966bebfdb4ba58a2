<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            Call writeLog("【End】星屑アップデータを終了します。")
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageUpdate = New System.Windows.Forms.TabPage
        Me.ButtonValueUpdate = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.TextBoxValueUpdateDetail = New System.Windows.Forms.TextBox
        Me.LabelUpdateDetail = New System.Windows.Forms.Label
        Me.LabelValueLastUpdate = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.LabelValueNewVersion = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.LabelValuePreVersion = New System.Windows.Forms.Label
        Me.LabelVersion = New System.Windows.Forms.Label
        Me.LabelValueState = New System.Windows.Forms.Label
        Me.LabelState = New System.Windows.Forms.Label
        Me.LabelValueName = New System.Windows.Forms.Label
        Me.LabelName = New System.Windows.Forms.Label
        Me.TabPageSetting = New System.Windows.Forms.TabPage
        Me.ButtonSettingApply = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.CheckBoxAutoConection = New System.Windows.Forms.CheckBox
        Me.TextBoxValueServer = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPageUpdate.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPageSetting.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, -2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(131, 265)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageUpdate)
        Me.TabControl1.Controls.Add(Me.TabPageSetting)
        Me.TabControl1.Location = New System.Drawing.Point(122, -2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(364, 265)
        Me.TabControl1.TabIndex = 1
        '
        'TabPageUpdate
        '
        Me.TabPageUpdate.Controls.Add(Me.ButtonValueUpdate)
        Me.TabPageUpdate.Controls.Add(Me.Button1)
        Me.TabPageUpdate.Controls.Add(Me.GroupBox1)
        Me.TabPageUpdate.Location = New System.Drawing.Point(4, 22)
        Me.TabPageUpdate.Name = "TabPageUpdate"
        Me.TabPageUpdate.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageUpdate.Size = New System.Drawing.Size(356, 239)
        Me.TabPageUpdate.TabIndex = 0
        Me.TabPageUpdate.Text = "アップデート"
        Me.TabPageUpdate.UseVisualStyleBackColor = True
        '
        'ButtonValueUpdate
        '
        Me.ButtonValueUpdate.Enabled = False
        Me.ButtonValueUpdate.Location = New System.Drawing.Point(275, 213)
        Me.ButtonValueUpdate.Name = "ButtonValueUpdate"
        Me.ButtonValueUpdate.Size = New System.Drawing.Size(75, 23)
        Me.ButtonValueUpdate.TabIndex = 2
        Me.ButtonValueUpdate.Text = "アップデート"
        Me.ButtonValueUpdate.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(154, 213)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(106, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "最新データ取得"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TextBoxValueUpdateDetail)
        Me.GroupBox1.Controls.Add(Me.LabelUpdateDetail)
        Me.GroupBox1.Controls.Add(Me.LabelValueLastUpdate)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.LabelValueNewVersion)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.LabelValuePreVersion)
        Me.GroupBox1.Controls.Add(Me.LabelVersion)
        Me.GroupBox1.Controls.Add(Me.LabelValueState)
        Me.GroupBox1.Controls.Add(Me.LabelState)
        Me.GroupBox1.Controls.Add(Me.LabelValueName)
        Me.GroupBox1.Controls.Add(Me.LabelName)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 7)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(343, 200)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "ゲーム情報"
        '
        'TextBoxValueUpdateDetail
        '
        Me.TextBoxValueUpdateDetail.Location = New System.Drawing.Point(13, 103)
        Me.TextBoxValueUpdateDetail.Multiline = True
        Me.TextBoxValueUpdateDetail.Name = "TextBoxValueUpdateDetail"
        Me.TextBoxValueUpdateDetail.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxValueUpdateDetail.Size = New System.Drawing.Size(324, 88)
        Me.TextBoxValueUpdateDetail.TabIndex = 11
        Me.TextBoxValueUpdateDetail.Text = "最新データ取得ボタンを押して、更新情報を取得してください。"
        '
        'LabelUpdateDetail
        '
        Me.LabelUpdateDetail.AutoSize = True
        Me.LabelUpdateDetail.Location = New System.Drawing.Point(11, 87)
        Me.LabelUpdateDetail.Name = "LabelUpdateDetail"
        Me.LabelUpdateDetail.Size = New System.Drawing.Size(55, 12)
        Me.LabelUpdateDetail.TabIndex = 10
        Me.LabelUpdateDetail.Text = "更新内容:"
        '
        'LabelValueLastUpdate
        '
        Me.LabelValueLastUpdate.AutoSize = True
        Me.LabelValueLastUpdate.Location = New System.Drawing.Point(85, 67)
        Me.LabelValueLastUpdate.Name = "LabelValueLastUpdate"
        Me.LabelValueLastUpdate.Size = New System.Drawing.Size(11, 12)
        Me.LabelValueLastUpdate.TabIndex = 9
        Me.LabelValueLastUpdate.Text = "-"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(9, 67)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(67, 12)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "最終更新日:"
        '
        'LabelValueNewVersion
        '
        Me.LabelValueNewVersion.AutoSize = True
        Me.LabelValueNewVersion.Location = New System.Drawing.Point(133, 50)
        Me.LabelValueNewVersion.Name = "LabelValueNewVersion"
        Me.LabelValueNewVersion.Size = New System.Drawing.Size(11, 12)
        Me.LabelValueNewVersion.TabIndex = 7
        Me.LabelValueNewVersion.Text = "-"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(109, 50)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(17, 12)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "→"
        '
        'LabelValuePreVersion
        '
        Me.LabelValuePreVersion.AutoSize = True
        Me.LabelValuePreVersion.Location = New System.Drawing.Point(67, 50)
        Me.LabelValuePreVersion.Name = "LabelValuePreVersion"
        Me.LabelValuePreVersion.Size = New System.Drawing.Size(11, 12)
        Me.LabelValuePreVersion.TabIndex = 5
        Me.LabelValuePreVersion.Text = "-"
        '
        'LabelVersion
        '
        Me.LabelVersion.AutoSize = True
        Me.LabelVersion.Location = New System.Drawing.Point(9, 50)
        Me.LabelVersion.Name = "LabelVersion"
        Me.LabelVersion.Size = New System.Drawing.Size(52, 12)
        Me.LabelVersion.TabIndex = 4
        Me.LabelVersion.Text = "バージョン:"
        '
        'LabelValueState
        '
        Me.LabelValueState.AutoSize = True
        Me.LabelValueState.Location = New System.Drawing.Point(45, 34)
        Me.LabelValueState.Name = "LabelValueState"
        Me.LabelValueState.Size = New System.Drawing.Size(65, 12)
        Me.LabelValueState.TabIndex = 3
        Me.LabelValueState.Text = "更新未確認"
        '
        'LabelState
        '
        Me.LabelState.AutoSize = True
        Me.LabelState.Location = New System.Drawing.Point(8, 34)
        Me.LabelState.Name = "LabelState"
        Me.LabelState.Size = New System.Drawing.Size(31, 12)
        Me.LabelState.TabIndex = 2
        Me.LabelState.Text = "状態:"
        '
        'LabelValueName
        '
        Me.LabelValueName.AutoSize = True
        Me.LabelValueName.Location = New System.Drawing.Point(46, 18)
        Me.LabelValueName.Name = "LabelValueName"
        Me.LabelValueName.Size = New System.Drawing.Size(11, 12)
        Me.LabelValueName.TabIndex = 1
        Me.LabelValueName.Text = "-"
        '
        'LabelName
        '
        Me.LabelName.AutoSize = True
        Me.LabelName.Location = New System.Drawing.Point(9, 18)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(31, 12)
        Me.LabelName.TabIndex = 0
        Me.LabelName.Text = "名称:"
        '
        'TabPageSetting
        '
        Me.TabPageSetting.Controls.Add(Me.ButtonSettingApply)
        Me.TabPageSetting.Controls.Add(Me.GroupBox2)
        Me.TabPageSetting.Location = New System.Drawing.Point(4, 22)
        Me.TabPageSetting.Name = "TabPageSetting"
        Me.TabPageSetting.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageSetting.Size = New System.Drawing.Size(356, 239)
        Me.TabPageSetting.TabIndex = 1
        Me.TabPageSetting.Text = "設定"
        Me.TabPageSetting.UseVisualStyleBackColor = True
        '
        'ButtonSettingApply
        '
        Me.ButtonSettingApply.Enabled = False
        Me.ButtonSettingApply.Location = New System.Drawing.Point(275, 113)
        Me.ButtonSettingApply.Name = "ButtonSettingApply"
        Me.ButtonSettingApply.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSettingApply.TabIndex = 1
        Me.ButtonSettingApply.Text = "適用"
        Me.ButtonSettingApply.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CheckBoxAutoConection)
        Me.GroupBox2.Controls.Add(Me.TextBoxValueServer)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Location = New System.Drawing.Point(7, 7)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(343, 100)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "設定情報"
        '
        'CheckBoxAutoConection
        '
        Me.CheckBoxAutoConection.AutoSize = True
        Me.CheckBoxAutoConection.Location = New System.Drawing.Point(9, 41)
        Me.CheckBoxAutoConection.Name = "CheckBoxAutoConection"
        Me.CheckBoxAutoConection.Size = New System.Drawing.Size(218, 16)
        Me.CheckBoxAutoConection.TabIndex = 2
        Me.CheckBoxAutoConection.Text = "起動時に自動的に最新データを取得する"
        Me.CheckBoxAutoConection.UseVisualStyleBackColor = True
        '
        'TextBoxValueServer
        '
        Me.TextBoxValueServer.Location = New System.Drawing.Point(56, 16)
        Me.TextBoxValueServer.Name = "TextBoxValueServer"
        Me.TextBoxValueServer.Size = New System.Drawing.Size(201, 19)
        Me.TextBoxValueServer.TabIndex = 1
        Me.TextBoxValueServer.Text = "http://updates.example/"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "接続先:"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(488, 263)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "星屑アップデータ"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageUpdate.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPageSetting.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageUpdate As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents TabPageSetting As System.Windows.Forms.TabPage
    Friend WithEvents LabelValueNewVersion As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LabelValuePreVersion As System.Windows.Forms.Label
    Friend WithEvents LabelVersion As System.Windows.Forms.Label
    Friend WithEvents LabelValueState As System.Windows.Forms.Label
    Friend WithEvents LabelState As System.Windows.Forms.Label
    Friend WithEvents LabelValueName As System.Windows.Forms.Label
    Friend WithEvents LabelValueLastUpdate As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TextBoxValueUpdateDetail As System.Windows.Forms.TextBox
    Friend WithEvents LabelUpdateDetail As System.Windows.Forms.Label
    Friend WithEvents ButtonValueUpdate As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonSettingApply As System.Windows.Forms.Button
    Friend WithEvents CheckBoxAutoConection As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxValueServer As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
