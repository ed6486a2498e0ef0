Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents ステータスバー As System.Windows.Forms.StatusStrip
    Friend WithEvents 印刷 As System.Windows.Forms.Button
    Friend WithEvents メニューバー As System.Windows.Forms.MenuStrip
    Friend WithEvents 印刷開始_MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ステータス As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents 印刷プレビューダイアログ As System.Windows.Forms.PrintPreviewDialog

    Private Sub InitializeComponent()
        Me.ステータスバー = New System.Windows.Forms.StatusStrip
        Me.ステータス = New System.Windows.Forms.ToolStripStatusLabel
        Me.印刷 = New System.Windows.Forms.Button
        Me.メニューバー = New System.Windows.Forms.MenuStrip
        Me.印刷開始_MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.印刷プレビューダイアログ = New System.Windows.Forms.PrintPreviewDialog
        Me.ステータスバー.SuspendLayout()
        Me.メニューバー.SuspendLayout()
        Me.SuspendLayout()
        '
        'ステータスバー
        '
        Me.ステータスバー.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ステータス})
        Me.ステータスバー.Location = New System.Drawing.Point(0, 244)
        Me.ステータスバー.Name = "ステータスバー"
        Me.ステータスバー.Size = New System.Drawing.Size(292, 22)
        Me.ステータスバー.TabIndex = 0
        Me.ステータスバー.Text = "StatusStrip1"
        '
        'ステータス
        '
        Me.ステータス.Name = "ステータス"
        Me.ステータス.Size = New System.Drawing.Size(0, 17)
        '
        '印刷
        '
        Me.印刷.Location = New System.Drawing.Point(58, 102)
        Me.印刷.Name = "印刷"
        Me.印刷.Size = New System.Drawing.Size(169, 43)
        Me.印刷.TabIndex = 1
        Me.印刷.Text = "印刷開始"
        Me.印刷.UseVisualStyleBackColor = True
        '
        'メニューバー
        '
        Me.メニューバー.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.印刷開始_MenuItem})
        Me.メニューバー.Location = New System.Drawing.Point(0, 0)
        Me.メニューバー.Name = "メニューバー"
        Me.メニューバー.Size = New System.Drawing.Size(292, 24)
        Me.メニューバー.TabIndex = 2
        Me.メニューバー.Text = "MenuStrip1"
        '
        '印刷開始_MenuItem
        '
        Me.印刷開始_MenuItem.Name = "印刷開始_MenuItem"
        Me.印刷開始_MenuItem.Size = New System.Drawing.Size(65, 20)
        Me.印刷開始_MenuItem.Text = "印刷開始"
        '
        '印刷プレビューダイアログ
        '
        Me.印刷プレビューダイアログ.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.印刷プレビューダイアログ.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.印刷プレビューダイアログ.ClientSize = New System.Drawing.Size(400, 300)
        Me.印刷プレビューダイアログ.Enabled = True
        Me.印刷プレビューダイアログ.Name = "印刷プレビューダイアログ"
        Me.印刷プレビューダイアログ.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.印刷)
        Me.Controls.Add(Me.ステータスバー)
        Me.Controls.Add(Me.メニューバー)
        Me.MainMenuStrip = Me.メニューバー
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ステータスバー.ResumeLayout(False)
        Me.ステータスバー.PerformLayout()
        Me.メニューバー.ResumeLayout(False)
        Me.メニューバー.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
