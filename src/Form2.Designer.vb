<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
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
        Me.GroupBoxAdv = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxPath = New System.Windows.Forms.TextBox()
        Me.CheckBoxGetTorrent = New System.Windows.Forms.CheckBox()
        Me.ButtonRun = New System.Windows.Forms.Button()
        Me.ButtonStop = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.TextBoxInfo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBoxAdv.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxAdv
        '
        Me.GroupBoxAdv.Controls.Add(Me.Label1)
        Me.GroupBoxAdv.Controls.Add(Me.TextBoxPath)
        Me.GroupBoxAdv.Controls.Add(Me.CheckBoxGetTorrent)
        Me.GroupBoxAdv.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBoxAdv.Location = New System.Drawing.Point(7, 5)
        Me.GroupBoxAdv.Name = "GroupBoxAdv"
        Me.GroupBoxAdv.Size = New System.Drawing.Size(234, 72)
        Me.GroupBoxAdv.TabIndex = 1
        Me.GroupBoxAdv.TabStop = False
        Me.GroupBoxAdv.Text = "高级"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 12)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "路径"
        '
        'TextBoxPath
        '
        Me.TextBoxPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextBoxPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxPath.Location = New System.Drawing.Point(49, 41)
        Me.TextBoxPath.Name = "TextBoxPath"
        Me.TextBoxPath.ReadOnly = True
        Me.TextBoxPath.Size = New System.Drawing.Size(178, 21)
        Me.TextBoxPath.TabIndex = 2
        '
        'CheckBoxGetTorrent
        '
        Me.CheckBoxGetTorrent.AutoSize = True
        Me.CheckBoxGetTorrent.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBoxGetTorrent.Location = New System.Drawing.Point(16, 19)
        Me.CheckBoxGetTorrent.Name = "CheckBoxGetTorrent"
        Me.CheckBoxGetTorrent.Size = New System.Drawing.Size(117, 16)
        Me.CheckBoxGetTorrent.TabIndex = 1
        Me.CheckBoxGetTorrent.Text = "同时获取种子文件"
        Me.CheckBoxGetTorrent.UseVisualStyleBackColor = True
        '
        'ButtonRun
        '
        Me.ButtonRun.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonRun.Location = New System.Drawing.Point(188, 226)
        Me.ButtonRun.Name = "ButtonRun"
        Me.ButtonRun.Size = New System.Drawing.Size(53, 36)
        Me.ButtonRun.TabIndex = 3
        Me.ButtonRun.Text = "转换"
        Me.ButtonRun.UseVisualStyleBackColor = True
        '
        'ButtonStop
        '
        Me.ButtonStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonStop.Location = New System.Drawing.Point(7, 226)
        Me.ButtonStop.Name = "ButtonStop"
        Me.ButtonStop.Size = New System.Drawing.Size(51, 36)
        Me.ButtonStop.TabIndex = 4
        Me.ButtonStop.Text = "停止"
        Me.ButtonStop.UseVisualStyleBackColor = True
        '
        'TextBoxInfo
        '
        Me.TextBoxInfo.BackColor = System.Drawing.SystemColors.Window
        Me.TextBoxInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxInfo.Location = New System.Drawing.Point(6, 101)
        Me.TextBoxInfo.Multiline = True
        Me.TextBoxInfo.Name = "TextBoxInfo"
        Me.TextBoxInfo.ReadOnly = True
        Me.TextBoxInfo.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBoxInfo.Size = New System.Drawing.Size(235, 119)
        Me.TextBoxInfo.TabIndex = 6
        Me.TextBoxInfo.WordWrap = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 86)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(137, 12)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "信息(双击拷贝到剪切板)"
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(249, 268)
        Me.Controls.Add(Me.TextBoxInfo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ButtonStop)
        Me.Controls.Add(Me.ButtonRun)
        Me.Controls.Add(Me.GroupBoxAdv)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "转换"
        Me.GroupBoxAdv.ResumeLayout(False)
        Me.GroupBoxAdv.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBoxAdv As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxGetTorrent As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxPath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonRun As System.Windows.Forms.Button
    Friend WithEvents ButtonStop As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents TextBoxInfo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
