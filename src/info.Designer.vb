<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class info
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
        Me.namelbl = New System.Windows.Forms.Label()
        Me.datelbl = New System.Windows.Forms.Label()
        Me.programmerlbl = New System.Windows.Forms.Label()
        Me.homepagelbl = New System.Windows.Forms.Label()
        Me.okbtn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'namelbl
        '
        Me.namelbl.AutoSize = True
        Me.namelbl.Location = New System.Drawing.Point(12, 12)
        Me.namelbl.Name = "namelbl"
        Me.namelbl.Size = New System.Drawing.Size(260, 15)
        Me.namelbl.TabIndex = 0
        '
        'datelbl
        '
        Me.datelbl.AutoSize = True
        Me.datelbl.Location = New System.Drawing.Point(12, 40)
        Me.datelbl.Name = "datelbl"
        Me.datelbl.Size = New System.Drawing.Size(260, 15)
        Me.datelbl.TabIndex = 1
        '
        'programmerlbl
        '
        Me.programmerlbl.AutoSize = True
        Me.programmerlbl.Location = New System.Drawing.Point(12, 64)
        Me.programmerlbl.Name = "programmerlbl"
        Me.programmerlbl.Size = New System.Drawing.Size(260, 15)
        Me.programmerlbl.TabIndex = 2
        '
        'homepagelbl
        '
        Me.homepagelbl.AutoSize = True
        Me.homepagelbl.Location = New System.Drawing.Point(12, 88)
        Me.homepagelbl.Name = "homepagelbl"
        Me.homepagelbl.Size = New System.Drawing.Size(260, 15)
        Me.homepagelbl.TabIndex = 3
        '
        'okbtn
        '
        Me.okbtn.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okbtn.Location = New System.Drawing.Point(197, 118)
        Me.okbtn.Name = "okbtn"
        Me.okbtn.Size = New System.Drawing.Size(75, 27)
        Me.okbtn.TabIndex = 4
        Me.okbtn.Text = "OK"
        Me.okbtn.UseVisualStyleBackColor = True
        '
        'info
        '
        Me.AcceptButton = Me.okbtn
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(284, 157)
        Me.Controls.Add(Me.okbtn)
        Me.Controls.Add(Me.homepagelbl)
        Me.Controls.Add(Me.programmerlbl)
        Me.Controls.Add(Me.datelbl)
        Me.Controls.Add(Me.namelbl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "info"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents namelbl As System.Windows.Forms.Label
    Friend WithEvents datelbl As System.Windows.Forms.Label
    Friend WithEvents programmerlbl As System.Windows.Forms.Label
    Friend WithEvents homepagelbl As System.Windows.Forms.Label
    Friend WithEvents okbtn As System.Windows.Forms.Button

End Class
