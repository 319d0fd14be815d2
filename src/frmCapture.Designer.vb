<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCapture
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
        Me.components = New System.ComponentModel.Container
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.等倍ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.縮小ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.拡大ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.白黒反転ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.閉じるToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.回転ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.回転なしToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.度回転ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.左右反転ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.左右反転180度ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Magenta
        Me.PictureBox1.Location = New System.Drawing.Point(0, 24)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(128, 64)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Text = "ChibiMoCompati"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.等倍ToolStripMenuItem, Me.縮小ToolStripMenuItem, Me.拡大ToolStripMenuItem, Me.ToolStripSeparator2, Me.白黒反転ToolStripMenuItem, Me.回転ToolStripMenuItem, Me.ToolStripSeparator1, Me.閉じるToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(153, 170)
        '
        '等倍ToolStripMenuItem
        '
        Me.等倍ToolStripMenuItem.Name = "等倍ToolStripMenuItem"
        Me.等倍ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.等倍ToolStripMenuItem.Text = "等倍"
        '
        '縮小ToolStripMenuItem
        '
        Me.縮小ToolStripMenuItem.Name = "縮小ToolStripMenuItem"
        Me.縮小ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.縮小ToolStripMenuItem.Text = "縮小"
        '
        '拡大ToolStripMenuItem
        '
        Me.拡大ToolStripMenuItem.Name = "拡大ToolStripMenuItem"
        Me.拡大ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.拡大ToolStripMenuItem.Text = "拡大"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(149, 6)
        '
        '白黒反転ToolStripMenuItem
        '
        Me.白黒反転ToolStripMenuItem.Name = "白黒反転ToolStripMenuItem"
        Me.白黒反転ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.白黒反転ToolStripMenuItem.Text = "白黒反転"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(149, 6)
        '
        '閉じるToolStripMenuItem
        '
        Me.閉じるToolStripMenuItem.Name = "閉じるToolStripMenuItem"
        Me.閉じるToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.閉じるToolStripMenuItem.Text = "閉じる"
        '
        '回転ToolStripMenuItem
        '
        Me.回転ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.回転なしToolStripMenuItem, Me.度回転ToolStripMenuItem, Me.左右反転ToolStripMenuItem, Me.左右反転180度ToolStripMenuItem})
        Me.回転ToolStripMenuItem.Name = "回転ToolStripMenuItem"
        Me.回転ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.回転ToolStripMenuItem.Text = "回転"
        '
        '回転なしToolStripMenuItem
        '
        Me.回転なしToolStripMenuItem.Name = "回転なしToolStripMenuItem"
        Me.回転なしToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.回転なしToolStripMenuItem.Text = "回転なし"
        '
        '度回転ToolStripMenuItem
        '
        Me.度回転ToolStripMenuItem.Name = "度回転ToolStripMenuItem"
        Me.度回転ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.度回転ToolStripMenuItem.Text = "180度回転"
        '
        '左右反転ToolStripMenuItem
        '
        Me.左右反転ToolStripMenuItem.Name = "左右反転ToolStripMenuItem"
        Me.左右反転ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.左右反転ToolStripMenuItem.Text = "左右反転"
        '
        '左右反転180度ToolStripMenuItem
        '
        Me.左右反転180度ToolStripMenuItem.Name = "左右反転180度ToolStripMenuItem"
        Me.左右反転180度ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.左右反転180度ToolStripMenuItem.Text = "左右反転180度"
        '
        'frmCapture
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Blue
        Me.ClientSize = New System.Drawing.Size(128, 39)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCapture"
        Me.ShowInTaskbar = False
        Me.Text = "frmCapture"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.Magenta
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 閉じるToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 等倍ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 縮小ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 拡大ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 白黒反転ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 回転ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 回転なしToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 度回転ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 左右反転ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 左右反転180度ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
