Partial Class Form1
    Inherits System.Windows.Forms.Form
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "サーバー"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(80, 8)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Text = "localhost"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(192, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "自ポート"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(264, 8)
        Me.TextBox2.Name = "TextBox2"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 35)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "ユーザー名"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(80, 32)
        Me.TextBox3.Name = "TextBox3"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(192, 31)
        Me.Button1.Name = "Button1"
        Me.Button1.Text = "接続"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(272, 31)
        Me.Button2.Name = "Button2"
        Me.Button2.Text = "ユーザー一覧"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 67)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "相手ホスト"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(80, 64)
        Me.TextBox4.Name = "TextBox4"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(192, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "相手ポート"
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(264, 64)
        Me.TextBox5.Name = "TextBox5"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 91)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "キーワード"
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(80, 88)
        Me.TextBox6.Name = "TextBox6"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(192, 87)
        Me.Button3.Name = "Button3"
        Me.Button3.Text = "送信"
        '
        'ListBox2
        '
        Me.ListBox2.Location = New System.Drawing.Point(8, 120)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.Size = New System.Drawing.Size(356, 232)
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(372, 360)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.TextBox1, Me.Label2, Me.TextBox2, Me.Label3, Me.TextBox3, Me.Button1, Me.Button2, Me.Label4, Me.TextBox4, Me.Label5, Me.TextBox5, Me.Label6, Me.TextBox6, Me.Button3, Me.ListBox2})
        Me.Name = "Form1"
        Me.Text = "Client"
        Me.ResumeLayout(False)

    End Sub

End Class
