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
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.runbtn = New System.Windows.Forms.PictureBox()
        Me.stopbtn = New System.Windows.Forms.PictureBox()
        Me.setbtn = New System.Windows.Forms.PictureBox()
        Me.infobtn = New System.Windows.Forms.PictureBox()
        CType(Me.runbtn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stopbtn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.setbtn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.infobtn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ListBox1
        '
        Me.ListBox1.AllowDrop = True
        Me.ListBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 15
        Me.ListBox1.Location = New System.Drawing.Point(8, 9)
        Me.ListBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(542, 122)
        Me.ListBox1.TabIndex = 5
        Me.ListBox1.TabStop = False
        '
        'BackgroundWorker1
        '
        '
        'runbtn
        '
        Me.runbtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.runbtn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.runbtn.Image = CType(resources.GetObject("runbtn.Image"), System.Drawing.Image)
        Me.runbtn.Location = New System.Drawing.Point(8, 139)
        Me.runbtn.Margin = New System.Windows.Forms.Padding(4)
        Me.runbtn.Name = "runbtn"
        Me.runbtn.Size = New System.Drawing.Size(27, 27)
        Me.runbtn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.runbtn.TabIndex = 9
        Me.runbtn.TabStop = False
        '
        'stopbtn
        '
        Me.stopbtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.stopbtn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.stopbtn.Image = CType(resources.GetObject("stopbtn.Image"), System.Drawing.Image)
        Me.stopbtn.Location = New System.Drawing.Point(43, 139)
        Me.stopbtn.Margin = New System.Windows.Forms.Padding(4)
        Me.stopbtn.Name = "stopbtn"
        Me.stopbtn.Size = New System.Drawing.Size(27, 27)
        Me.stopbtn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.stopbtn.TabIndex = 10
        Me.stopbtn.TabStop = False
        '
        'setbtn
        '
        Me.setbtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.setbtn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.setbtn.Image = CType(resources.GetObject("setbtn.Image"), System.Drawing.Image)
        Me.setbtn.Location = New System.Drawing.Point(488, 139)
        Me.setbtn.Margin = New System.Windows.Forms.Padding(4)
        Me.setbtn.Name = "setbtn"
        Me.setbtn.Size = New System.Drawing.Size(27, 27)
        Me.setbtn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.setbtn.TabIndex = 11
        Me.setbtn.TabStop = False
        '
        'infobtn
        '
        Me.infobtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.infobtn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.infobtn.Image = CType(resources.GetObject("infobtn.Image"), System.Drawing.Image)
        Me.infobtn.Location = New System.Drawing.Point(523, 139)
        Me.infobtn.Margin = New System.Windows.Forms.Padding(4)
        Me.infobtn.Name = "infobtn"
        Me.infobtn.Size = New System.Drawing.Size(27, 27)
        Me.infobtn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.infobtn.TabIndex = 12
        Me.infobtn.TabStop = False
        '
        'Form1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(561, 173)
        Me.Controls.Add(Me.infobtn)
        Me.Controls.Add(Me.setbtn)
        Me.Controls.Add(Me.stopbtn)
        Me.Controls.Add(Me.runbtn)
        Me.Controls.Add(Me.ListBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        CType(Me.runbtn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stopbtn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.setbtn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.infobtn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents runbtn As System.Windows.Forms.PictureBox
    Friend WithEvents stopbtn As System.Windows.Forms.PictureBox
    Friend WithEvents setbtn As System.Windows.Forms.PictureBox
    Friend WithEvents infobtn As System.Windows.Forms.PictureBox

End Class
