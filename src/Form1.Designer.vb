<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonToMagnet = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonOnTop = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonClipboard = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonAbout = New System.Windows.Forms.ToolStripButton()
        Me.TextBoxHash = New System.Windows.Forms.TextBox()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonToMagnet, Me.ToolStripSeparator3, Me.ToolStripButtonOnTop, Me.ToolStripButtonClipboard, Me.ToolStripSeparator4, Me.ToolStripButtonAbout})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(462, 25)
        Me.ToolStrip1.TabIndex = 4
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButtonToMagnet
        '
        Me.ToolStripButtonToMagnet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonToMagnet.Image = CType(resources.GetObject("ToolStripButtonToMagnet.Image"), System.Drawing.Image)
        Me.ToolStripButtonToMagnet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonToMagnet.Name = "ToolStripButtonToMagnet"
        Me.ToolStripButtonToMagnet.Size = New System.Drawing.Size(93, 22)
        Me.ToolStripButtonToMagnet.Text = "哈希→磁力链接"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButtonOnTop
        '
        Me.ToolStripButtonOnTop.CheckOnClick = True
        Me.ToolStripButtonOnTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonOnTop.Image = CType(resources.GetObject("ToolStripButtonOnTop.Image"), System.Drawing.Image)
        Me.ToolStripButtonOnTop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonOnTop.Name = "ToolStripButtonOnTop"
        Me.ToolStripButtonOnTop.Size = New System.Drawing.Size(57, 22)
        Me.ToolStripButtonOnTop.Text = "窗体置顶"
        '
        'ToolStripButtonClipboard
        '
        Me.ToolStripButtonClipboard.CheckOnClick = True
        Me.ToolStripButtonClipboard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonClipboard.Image = CType(resources.GetObject("ToolStripButtonClipboard.Image"), System.Drawing.Image)
        Me.ToolStripButtonClipboard.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonClipboard.Name = "ToolStripButtonClipboard"
        Me.ToolStripButtonClipboard.Size = New System.Drawing.Size(105, 22)
        Me.ToolStripButtonClipboard.Text = "监视剪切板并提取"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButtonAbout
        '
        Me.ToolStripButtonAbout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonAbout.Image = CType(resources.GetObject("ToolStripButtonAbout.Image"), System.Drawing.Image)
        Me.ToolStripButtonAbout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonAbout.Name = "ToolStripButtonAbout"
        Me.ToolStripButtonAbout.Size = New System.Drawing.Size(33, 22)
        Me.ToolStripButtonAbout.Text = "关于"
        '
        'TextBoxHash
        '
        Me.TextBoxHash.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxHash.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TextBoxHash.Location = New System.Drawing.Point(0, 28)
        Me.TextBoxHash.MaxLength = 3276767
        Me.TextBoxHash.Multiline = True
        Me.TextBoxHash.Name = "TextBoxHash"
        Me.TextBoxHash.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxHash.Size = New System.Drawing.Size(461, 348)
        Me.TextBoxHash.TabIndex = 9
        Me.TextBoxHash.WordWrap = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(462, 378)
        Me.Controls.Add(Me.TextBoxHash)
        Me.Controls.Add(Me.ToolStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "HashToMagnet"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonToMagnet As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonOnTop As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonAbout As System.Windows.Forms.ToolStripButton
    Friend WithEvents TextBoxHash As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripButtonClipboard As System.Windows.Forms.ToolStripButton

End Class
