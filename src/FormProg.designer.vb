Partial Public Class FormProg
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents 確認 As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.確認 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "キー項目"
        Me.Label1.Left = 33
        Me.Label1.Top = 42
        Me.Label1.Width = 49
        Me.Label1.Height = 12
        Me.Label1.AutoSize = True

        '
        'TextBox1
        '
        Me.TextBox1.TabIndex = 20
        Me.TextBox1.Left = 101
        Me.TextBox1.Top = 39
        Me.TextBox1.Width = 107
        Me.TextBox1.Height = 19

        '
        '確認
        '
        Me.確認.TabIndex = 30
        Me.確認.Text = "確認"
        Me.確認.Left = 246
        Me.確認.Top = 36
        Me.確認.Width = 89
        Me.確認.Height = 25
        Me.確認.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.TabIndex = 31
        Me.TextBox2.Left = 101
        Me.TextBox2.Top = 70
        Me.TextBox2.Width = 107
        Me.TextBox2.Height = 19
        '
        'FormProg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(378, 273)
        Me.Controls.Add(Me.確認)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.TextBox2)
        Me.Text = "VB.NET Form アプリケーション"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
