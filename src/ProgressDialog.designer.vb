<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.downloadState = New System.Windows.Forms.Label
        Me.installState = New System.Windows.Forms.Label
        Me.currentState = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(23, 93)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(342, 26)
        Me.ProgressBar1.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "パッチのダウンロード..."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(21, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 12)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "パッチのインストール..."
        '
        'downloadState
        '
        Me.downloadState.AutoSize = True
        Me.downloadState.Location = New System.Drawing.Point(129, 18)
        Me.downloadState.Name = "downloadState"
        Me.downloadState.Size = New System.Drawing.Size(72, 12)
        Me.downloadState.TabIndex = 3
        Me.downloadState.Text = "ダウンロード中"
        '
        'installState
        '
        Me.installState.AutoSize = True
        Me.installState.Location = New System.Drawing.Point(129, 40)
        Me.installState.Name = "installState"
        Me.installState.Size = New System.Drawing.Size(0, 12)
        Me.installState.TabIndex = 4
        '
        'currentState
        '
        Me.currentState.AutoSize = True
        Me.currentState.Location = New System.Drawing.Point(26, 71)
        Me.currentState.Name = "currentState"
        Me.currentState.Size = New System.Drawing.Size(142, 12)
        Me.currentState.TabIndex = 5
        Me.currentState.Text = "xxxをダウンロードしています。"
        '
        'ProgressDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(391, 131)
        Me.Controls.Add(Me.currentState)
        Me.Controls.Add(Me.installState)
        Me.Controls.Add(Me.downloadState)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProgressDialog"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ProgressDialog"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents downloadState As System.Windows.Forms.Label
    Friend WithEvents installState As System.Windows.Forms.Label
    Friend WithEvents currentState As System.Windows.Forms.Label
End Class
