<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FmAutoUpdate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.NowTimeToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PoweredbyToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lbPBNowFileByte = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnDownload = New System.Windows.Forms.Button()
        Me.lbTotalByte = New System.Windows.Forms.Label()
        Me.lbFileVersion = New System.Windows.Forms.Label()
        Me.lbTotalCount = New System.Windows.Forms.Label()
        Me.lbFileByte = New System.Windows.Forms.Label()
        Me.lbFileName = New System.Windows.Forms.Label()
        Me.pbNowFileByte = New System.Windows.Forms.ProgressBar()
        Me.TimerNowTime = New System.Windows.Forms.Timer(Me.components)
        Me.lbPBTotalCount = New System.Windows.Forms.Label()
        Me.pbTotalDownloadCount = New System.Windows.Forms.ProgressBar()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FunctionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewUpdateInfoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelDownload = New System.Windows.Forms.Panel()
        Me.PanelCheck = New System.Windows.Forms.Panel()
        Me.lbCheckStat = New System.Windows.Forms.Label()
        Me.pbCheck = New System.Windows.Forms.ProgressBar()
        Me.StatusStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.PanelDownload.SuspendLayout()
        Me.PanelCheck.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NowTimeToolStripStatusLabel, Me.PoweredbyToolStripStatusLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 249)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(521, 22)
        Me.StatusStrip1.TabIndex = 22
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'NowTimeToolStripStatusLabel
        '
        Me.NowTimeToolStripStatusLabel.Name = "NowTimeToolStripStatusLabel"
        Me.NowTimeToolStripStatusLabel.Size = New System.Drawing.Size(435, 17)
        Me.NowTimeToolStripStatusLabel.Spring = True
        '
        'PoweredbyToolStripStatusLabel
        '
        Me.PoweredbyToolStripStatusLabel.IsLink = True
        Me.PoweredbyToolStripStatusLabel.Name = "PoweredbyToolStripStatusLabel"
        Me.PoweredbyToolStripStatusLabel.Size = New System.Drawing.Size(71, 17)
        Me.PoweredbyToolStripStatusLabel.Text = "Maker. Nori"
        Me.PoweredbyToolStripStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbPBNowFileByte
        '
        Me.lbPBNowFileByte.AutoSize = True
        Me.lbPBNowFileByte.Location = New System.Drawing.Point(475, 200)
        Me.lbPBNowFileByte.Name = "lbPBNowFileByte"
        Me.lbPBNowFileByte.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbPBNowFileByte.Size = New System.Drawing.Size(43, 17)
        Me.lbPBNowFileByte.TabIndex = 21
        Me.lbPBNowFileByte.Text = "000%"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnDownload)
        Me.GroupBox1.Controls.Add(Me.lbTotalByte)
        Me.GroupBox1.Controls.Add(Me.lbFileVersion)
        Me.GroupBox1.Controls.Add(Me.lbTotalCount)
        Me.GroupBox1.Controls.Add(Me.lbFileByte)
        Me.GroupBox1.Controls.Add(Me.lbFileName)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 33)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(515, 159)
        Me.GroupBox1.TabIndex = 20
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "下載訊息"
        '
        'btnDownload
        '
        Me.btnDownload.Location = New System.Drawing.Point(434, 52)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(75, 75)
        Me.btnDownload.TabIndex = 8
        Me.btnDownload.UseVisualStyleBackColor = True
        '
        'lbTotalByte
        '
        Me.lbTotalByte.AutoSize = True
        Me.lbTotalByte.Location = New System.Drawing.Point(18, 52)
        Me.lbTotalByte.Name = "lbTotalByte"
        Me.lbTotalByte.Size = New System.Drawing.Size(99, 17)
        Me.lbTotalByte.TabIndex = 7
        Me.lbTotalByte.Text = "總更新位元組："
        '
        'lbFileVersion
        '
        Me.lbFileVersion.AutoSize = True
        Me.lbFileVersion.Location = New System.Drawing.Point(18, 106)
        Me.lbFileVersion.Name = "lbFileVersion"
        Me.lbFileVersion.Size = New System.Drawing.Size(99, 17)
        Me.lbFileVersion.TabIndex = 6
        Me.lbFileVersion.Text = "更新檔案版本："
        '
        'lbTotalCount
        '
        Me.lbTotalCount.AutoSize = True
        Me.lbTotalCount.Location = New System.Drawing.Point(18, 25)
        Me.lbTotalCount.Name = "lbTotalCount"
        Me.lbTotalCount.Size = New System.Drawing.Size(99, 17)
        Me.lbTotalCount.TabIndex = 5
        Me.lbTotalCount.Text = "總更新檔案數："
        '
        'lbFileByte
        '
        Me.lbFileByte.AutoSize = True
        Me.lbFileByte.Location = New System.Drawing.Point(18, 133)
        Me.lbFileByte.Name = "lbFileByte"
        Me.lbFileByte.Size = New System.Drawing.Size(99, 17)
        Me.lbFileByte.TabIndex = 1
        Me.lbFileByte.Text = "更新檔案大小："
        '
        'lbFileName
        '
        Me.lbFileName.AutoSize = True
        Me.lbFileName.Location = New System.Drawing.Point(18, 79)
        Me.lbFileName.Name = "lbFileName"
        Me.lbFileName.Size = New System.Drawing.Size(99, 17)
        Me.lbFileName.TabIndex = 0
        Me.lbFileName.Text = "更新檔案名稱："
        '
        'pbNowFileByte
        '
        Me.pbNowFileByte.Location = New System.Drawing.Point(3, 195)
        Me.pbNowFileByte.Margin = New System.Windows.Forms.Padding(4)
        Me.pbNowFileByte.Name = "pbNowFileByte"
        Me.pbNowFileByte.Size = New System.Drawing.Size(465, 22)
        Me.pbNowFileByte.TabIndex = 19
        '
        'TimerNowTime
        '
        '
        'lbPBTotalCount
        '
        Me.lbPBTotalCount.AutoSize = True
        Me.lbPBTotalCount.Location = New System.Drawing.Point(475, 228)
        Me.lbPBTotalCount.Name = "lbPBTotalCount"
        Me.lbPBTotalCount.Size = New System.Drawing.Size(43, 17)
        Me.lbPBTotalCount.TabIndex = 24
        Me.lbPBTotalCount.Text = "000%"
        '
        'pbTotalDownloadCount
        '
        Me.pbTotalDownloadCount.Location = New System.Drawing.Point(3, 223)
        Me.pbTotalDownloadCount.Margin = New System.Windows.Forms.Padding(4)
        Me.pbTotalDownloadCount.Name = "pbTotalDownloadCount"
        Me.pbTotalDownloadCount.Size = New System.Drawing.Size(465, 22)
        Me.pbTotalDownloadCount.TabIndex = 23
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FunctionToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(521, 24)
        Me.MenuStrip1.TabIndex = 25
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FunctionToolStripMenuItem
        '
        Me.FunctionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshToolStripMenuItem, Me.ViewUpdateInfoToolStripMenuItem})
        Me.FunctionToolStripMenuItem.Name = "FunctionToolStripMenuItem"
        Me.FunctionToolStripMenuItem.Size = New System.Drawing.Size(68, 20)
        Me.FunctionToolStripMenuItem.Text = "Function"
        '
        'RefreshToolStripMenuItem
        '
        Me.RefreshToolStripMenuItem.Name = "RefreshToolStripMenuItem"
        Me.RefreshToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.RefreshToolStripMenuItem.Text = "Refresh"
        '
        'ViewUpdateInfoToolStripMenuItem
        '
        Me.ViewUpdateInfoToolStripMenuItem.Name = "ViewUpdateInfoToolStripMenuItem"
        Me.ViewUpdateInfoToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.ViewUpdateInfoToolStripMenuItem.Text = "ViewUpdateInfo"
        '
        'PanelDownload
        '
        Me.PanelDownload.Controls.Add(Me.pbNowFileByte)
        Me.PanelDownload.Controls.Add(Me.lbPBTotalCount)
        Me.PanelDownload.Controls.Add(Me.lbPBNowFileByte)
        Me.PanelDownload.Controls.Add(Me.pbTotalDownloadCount)
        Me.PanelDownload.Controls.Add(Me.GroupBox1)
        Me.PanelDownload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDownload.Location = New System.Drawing.Point(0, 0)
        Me.PanelDownload.Name = "PanelDownload"
        Me.PanelDownload.Size = New System.Drawing.Size(521, 271)
        Me.PanelDownload.TabIndex = 2
        '
        'PanelCheck
        '
        Me.PanelCheck.Controls.Add(Me.lbCheckStat)
        Me.PanelCheck.Controls.Add(Me.pbCheck)
        Me.PanelCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelCheck.Location = New System.Drawing.Point(0, 0)
        Me.PanelCheck.Name = "PanelCheck"
        Me.PanelCheck.Size = New System.Drawing.Size(521, 271)
        Me.PanelCheck.TabIndex = 27
        '
        'lbCheckStat
        '
        Me.lbCheckStat.AutoSize = True
        Me.lbCheckStat.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lbCheckStat.Location = New System.Drawing.Point(12, 10)
        Me.lbCheckStat.Name = "lbCheckStat"
        Me.lbCheckStat.Size = New System.Drawing.Size(48, 17)
        Me.lbCheckStat.TabIndex = 1
        Me.lbCheckStat.Text = "Label3"
        '
        'pbCheck
        '
        Me.pbCheck.Location = New System.Drawing.Point(12, 33)
        Me.pbCheck.Name = "pbCheck"
        Me.pbCheck.Size = New System.Drawing.Size(500, 32)
        Me.pbCheck.TabIndex = 0
        '
        'FmAutoUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(521, 271)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.PanelCheck)
        Me.Controls.Add(Me.PanelDownload)
        Me.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FmAutoUpdate"
        Me.Text = "AutoUpdate_v0.0.0.0"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.PanelDownload.ResumeLayout(False)
        Me.PanelDownload.PerformLayout()
        Me.PanelCheck.ResumeLayout(False)
        Me.PanelCheck.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents PoweredbyToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbPBNowFileByte As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbFileByte As System.Windows.Forms.Label
    Friend WithEvents lbFileName As System.Windows.Forms.Label
    Friend WithEvents pbNowFileByte As System.Windows.Forms.ProgressBar
    Friend WithEvents NowTimeToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TimerNowTime As System.Windows.Forms.Timer
    Friend WithEvents lbTotalCount As System.Windows.Forms.Label
    Friend WithEvents lbFileVersion As System.Windows.Forms.Label
    Friend WithEvents lbPBTotalCount As System.Windows.Forms.Label
    Friend WithEvents pbTotalDownloadCount As System.Windows.Forms.ProgressBar
    Friend WithEvents lbTotalByte As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FunctionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RefreshToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDownload As System.Windows.Forms.Button
    Friend WithEvents PanelDownload As System.Windows.Forms.Panel
    Friend WithEvents PanelCheck As System.Windows.Forms.Panel
    Friend WithEvents lbCheckStat As System.Windows.Forms.Label
    Friend WithEvents pbCheck As System.Windows.Forms.ProgressBar
    Friend WithEvents ViewUpdateInfoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
