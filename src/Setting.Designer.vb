<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Setting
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.encodegb = New System.Windows.Forms.GroupBox()
        Me.wavpackrb = New System.Windows.Forms.RadioButton()
        Me.flacrb = New System.Windows.Forms.RadioButton()
        Me.savegb = New System.Windows.Forms.GroupBox()
        Me.orgrb = New System.Windows.Forms.RadioButton()
        Me.folderrb = New System.Windows.Forms.RadioButton()
        Me.foldertb = New System.Windows.Forms.TextBox()
        Me.wavpackgb = New System.Windows.Forms.GroupBox()
        Me.highrb = New System.Windows.Forms.RadioButton()
        Me.normalrb = New System.Windows.Forms.RadioButton()
        Me.lowrb = New System.Windows.Forms.RadioButton()
        Me.exechk = New System.Windows.Forms.CheckBox()
        Me.okbtn = New System.Windows.Forms.Button()
        Me.cancelbtn = New System.Windows.Forms.Button()
        Me.encodegb.SuspendLayout()
        Me.savegb.SuspendLayout()
        Me.wavpackgb.SuspendLayout()
        Me.SuspendLayout()
        '
        'encodegb
        '
        Me.encodegb.Controls.Add(Me.wavpackrb)
        Me.encodegb.Controls.Add(Me.flacrb)
        Me.encodegb.Location = New System.Drawing.Point(12, 12)
        Me.encodegb.Name = "encodegb"
        Me.encodegb.Size = New System.Drawing.Size(300, 50)
        Me.encodegb.TabIndex = 0
        Me.encodegb.TabStop = False
        Me.encodegb.Text = "エンコード形式"
        '
        'wavpackrb
        '
        Me.wavpackrb.AutoSize = True
        Me.wavpackrb.Location = New System.Drawing.Point(12, 20)
        Me.wavpackrb.Name = "wavpackrb"
        Me.wavpackrb.Size = New System.Drawing.Size(78, 19)
        Me.wavpackrb.TabIndex = 0
        Me.wavpackrb.Text = "WavPack"
        Me.wavpackrb.UseVisualStyleBackColor = True
        '
        'flacrb
        '
        Me.flacrb.AutoSize = True
        Me.flacrb.Location = New System.Drawing.Point(120, 20)
        Me.flacrb.Name = "flacrb"
        Me.flacrb.Size = New System.Drawing.Size(56, 19)
        Me.flacrb.TabIndex = 1
        Me.flacrb.Text = "FLAC"
        Me.flacrb.UseVisualStyleBackColor = True
        '
        'savegb
        '
        Me.savegb.Controls.Add(Me.orgrb)
        Me.savegb.Controls.Add(Me.folderrb)
        Me.savegb.Controls.Add(Me.foldertb)
        Me.savegb.Location = New System.Drawing.Point(12, 68)
        Me.savegb.Name = "savegb"
        Me.savegb.Size = New System.Drawing.Size(300, 76)
        Me.savegb.TabIndex = 1
        Me.savegb.TabStop = False
        Me.savegb.Text = "保存先"
        '
        'orgrb
        '
        Me.orgrb.AutoSize = True
        Me.orgrb.Location = New System.Drawing.Point(12, 20)
        Me.orgrb.Name = "orgrb"
        Me.orgrb.Size = New System.Drawing.Size(170, 19)
        Me.orgrb.TabIndex = 0
        Me.orgrb.Text = "元のファイルと同じフォルダ"
        Me.orgrb.UseVisualStyleBackColor = True
        '
        'folderrb
        '
        Me.folderrb.AutoSize = True
        Me.folderrb.Location = New System.Drawing.Point(12, 46)
        Me.folderrb.Name = "folderrb"
        Me.folderrb.Size = New System.Drawing.Size(92, 19)
        Me.folderrb.TabIndex = 1
        Me.folderrb.Text = "指定フォルダ"
        Me.folderrb.UseVisualStyleBackColor = True
        '
        'foldertb
        '
        Me.foldertb.Location = New System.Drawing.Point(110, 44)
        Me.foldertb.Name = "foldertb"
        Me.foldertb.Size = New System.Drawing.Size(180, 22)
        Me.foldertb.TabIndex = 2
        '
        'wavpackgb
        '
        Me.wavpackgb.Controls.Add(Me.highrb)
        Me.wavpackgb.Controls.Add(Me.normalrb)
        Me.wavpackgb.Controls.Add(Me.lowrb)
        Me.wavpackgb.Controls.Add(Me.exechk)
        Me.wavpackgb.Location = New System.Drawing.Point(12, 150)
        Me.wavpackgb.Name = "wavpackgb"
        Me.wavpackgb.Size = New System.Drawing.Size(300, 76)
        Me.wavpackgb.TabIndex = 2
        Me.wavpackgb.TabStop = False
        Me.wavpackgb.Text = "WavPack 圧縮率"
        '
        'highrb
        '
        Me.highrb.AutoSize = True
        Me.highrb.Location = New System.Drawing.Point(12, 20)
        Me.highrb.Name = "highrb"
        Me.highrb.Size = New System.Drawing.Size(40, 19)
        Me.highrb.TabIndex = 0
        Me.highrb.Text = "高"
        Me.highrb.UseVisualStyleBackColor = True
        '
        'normalrb
        '
        Me.normalrb.AutoSize = True
        Me.normalrb.Location = New System.Drawing.Point(80, 20)
        Me.normalrb.Name = "normalrb"
        Me.normalrb.Size = New System.Drawing.Size(52, 19)
        Me.normalrb.TabIndex = 1
        Me.normalrb.Text = "標準"
        Me.normalrb.UseVisualStyleBackColor = True
        '
        'lowrb
        '
        Me.lowrb.AutoSize = True
        Me.lowrb.Location = New System.Drawing.Point(160, 20)
        Me.lowrb.Name = "lowrb"
        Me.lowrb.Size = New System.Drawing.Size(40, 19)
        Me.lowrb.TabIndex = 2
        Me.lowrb.Text = "低"
        Me.lowrb.UseVisualStyleBackColor = True
        '
        'exechk
        '
        Me.exechk.AutoSize = True
        Me.exechk.Location = New System.Drawing.Point(12, 48)
        Me.exechk.Name = "exechk"
        Me.exechk.Size = New System.Drawing.Size(220, 19)
        Me.exechk.TabIndex = 3
        Me.exechk.Text = "自己解凍形式(.exe)で作成する"
        Me.exechk.UseVisualStyleBackColor = True
        '
        'okbtn
        '
        Me.okbtn.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okbtn.Location = New System.Drawing.Point(156, 236)
        Me.okbtn.Name = "okbtn"
        Me.okbtn.Size = New System.Drawing.Size(75, 27)
        Me.okbtn.TabIndex = 3
        Me.okbtn.Text = "OK"
        Me.okbtn.UseVisualStyleBackColor = True
        '
        'cancelbtn
        '
        Me.cancelbtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelbtn.Location = New System.Drawing.Point(237, 236)
        Me.cancelbtn.Name = "cancelbtn"
        Me.cancelbtn.Size = New System.Drawing.Size(75, 27)
        Me.cancelbtn.TabIndex = 4
        Me.cancelbtn.Text = "キャンセル"
        Me.cancelbtn.UseVisualStyleBackColor = True
        '
        'Setting
        '
        Me.AcceptButton = Me.okbtn
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.cancelbtn
        Me.ClientSize = New System.Drawing.Size(324, 275)
        Me.Controls.Add(Me.cancelbtn)
        Me.Controls.Add(Me.okbtn)
        Me.Controls.Add(Me.wavpackgb)
        Me.Controls.Add(Me.savegb)
        Me.Controls.Add(Me.encodegb)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Setting"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "設定"
        Me.encodegb.ResumeLayout(False)
        Me.encodegb.PerformLayout()
        Me.savegb.ResumeLayout(False)
        Me.savegb.PerformLayout()
        Me.wavpackgb.ResumeLayout(False)
        Me.wavpackgb.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents encodegb As System.Windows.Forms.GroupBox
    Friend WithEvents wavpackrb As System.Windows.Forms.RadioButton
    Friend WithEvents flacrb As System.Windows.Forms.RadioButton
    Friend WithEvents savegb As System.Windows.Forms.GroupBox
    Friend WithEvents orgrb As System.Windows.Forms.RadioButton
    Friend WithEvents folderrb As System.Windows.Forms.RadioButton
    Friend WithEvents foldertb As System.Windows.Forms.TextBox
    Friend WithEvents wavpackgb As System.Windows.Forms.GroupBox
    Friend WithEvents highrb As System.Windows.Forms.RadioButton
    Friend WithEvents normalrb As System.Windows.Forms.RadioButton
    Friend WithEvents lowrb As System.Windows.Forms.RadioButton
    Friend WithEvents exechk As System.Windows.Forms.CheckBox
    Friend WithEvents okbtn As System.Windows.Forms.Button
    Friend WithEvents cancelbtn As System.Windows.Forms.Button

End Class
