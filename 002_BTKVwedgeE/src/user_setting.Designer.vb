<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class user_setting
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.end_button = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.back_text2 = New System.Windows.Forms.TextBox
        Me.host_label = New System.Windows.Forms.Label
        Me.iptext1 = New System.Windows.Forms.TextBox
        Me.iptext2 = New System.Windows.Forms.TextBox
        Me.iptext3 = New System.Windows.Forms.TextBox
        Me.iptext4 = New System.Windows.Forms.TextBox
        Me.iplabel1 = New System.Windows.Forms.Label
        Me.iplabel2 = New System.Windows.Forms.Label
        Me.iplabel3 = New System.Windows.Forms.Label
        Me.portno_label = New System.Windows.Forms.Label
        Me.port_text = New System.Windows.Forms.TextBox
        Me.light_combo = New System.Windows.Forms.CheckBox
        Me.small_combo = New System.Windows.Forms.CheckBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.title_label = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.dm_text = New System.Windows.Forms.TextBox
        Me.dmno_label = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'end_button
        '
        Me.end_button.BackColor = System.Drawing.Color.PaleGreen
        Me.end_button.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.end_button.ForeColor = System.Drawing.Color.Black
        Me.end_button.Location = New System.Drawing.Point(183, 2)
        Me.end_button.Name = "end_button"
        Me.end_button.Size = New System.Drawing.Size(52, 25)
        Me.end_button.TabIndex = 7
        Me.end_button.Text = "Back"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.MintCream
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(11, 116)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(127, 20)
        Me.Label1.Text = "Comm setting"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'back_text2
        '
        Me.back_text2.BackColor = System.Drawing.Color.MintCream
        Me.back_text2.Enabled = False
        Me.back_text2.Location = New System.Drawing.Point(6, 124)
        Me.back_text2.Multiline = True
        Me.back_text2.Name = "back_text2"
        Me.back_text2.ReadOnly = True
        Me.back_text2.Size = New System.Drawing.Size(227, 125)
        Me.back_text2.TabIndex = 78
        Me.back_text2.TabStop = False
        '
        'host_label
        '
        Me.host_label.BackColor = System.Drawing.Color.MintCream
        Me.host_label.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.host_label.ForeColor = System.Drawing.Color.Black
        Me.host_label.Location = New System.Drawing.Point(14, 142)
        Me.host_label.Name = "host_label"
        Me.host_label.Size = New System.Drawing.Size(112, 23)
        Me.host_label.Text = "Host IP"
        '
        'iptext1
        '
        Me.iptext1.BackColor = System.Drawing.Color.White
        Me.iptext1.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular)
        Me.iptext1.Location = New System.Drawing.Point(17, 165)
        Me.iptext1.MaxLength = 3
        Me.iptext1.Name = "iptext1"
        Me.iptext1.Size = New System.Drawing.Size(42, 29)
        Me.iptext1.TabIndex = 0
        Me.iptext1.Text = "192"
        '
        'iptext2
        '
        Me.iptext2.BackColor = System.Drawing.Color.White
        Me.iptext2.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular)
        Me.iptext2.Location = New System.Drawing.Point(72, 165)
        Me.iptext2.MaxLength = 3
        Me.iptext2.Name = "iptext2"
        Me.iptext2.Size = New System.Drawing.Size(42, 29)
        Me.iptext2.TabIndex = 1
        Me.iptext2.Text = "168"
        '
        'iptext3
        '
        Me.iptext3.BackColor = System.Drawing.Color.White
        Me.iptext3.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular)
        Me.iptext3.Location = New System.Drawing.Point(126, 165)
        Me.iptext3.MaxLength = 3
        Me.iptext3.Name = "iptext3"
        Me.iptext3.Size = New System.Drawing.Size(42, 29)
        Me.iptext3.TabIndex = 2
        Me.iptext3.Text = "100"
        '
        'iptext4
        '
        Me.iptext4.BackColor = System.Drawing.Color.White
        Me.iptext4.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular)
        Me.iptext4.Location = New System.Drawing.Point(181, 165)
        Me.iptext4.MaxLength = 3
        Me.iptext4.Name = "iptext4"
        Me.iptext4.Size = New System.Drawing.Size(42, 29)
        Me.iptext4.TabIndex = 3
        Me.iptext4.Text = "10"
        '
        'iplabel1
        '
        Me.iplabel1.BackColor = System.Drawing.Color.MintCream
        Me.iplabel1.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.iplabel1.ForeColor = System.Drawing.Color.Black
        Me.iplabel1.Location = New System.Drawing.Point(60, 171)
        Me.iplabel1.Name = "iplabel1"
        Me.iplabel1.Size = New System.Drawing.Size(12, 25)
        Me.iplabel1.Text = "."
        '
        'iplabel2
        '
        Me.iplabel2.BackColor = System.Drawing.Color.MintCream
        Me.iplabel2.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.iplabel2.ForeColor = System.Drawing.Color.Black
        Me.iplabel2.Location = New System.Drawing.Point(114, 171)
        Me.iplabel2.Name = "iplabel2"
        Me.iplabel2.Size = New System.Drawing.Size(12, 25)
        Me.iplabel2.Text = "."
        '
        'iplabel3
        '
        Me.iplabel3.BackColor = System.Drawing.Color.MintCream
        Me.iplabel3.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.iplabel3.ForeColor = System.Drawing.Color.Black
        Me.iplabel3.Location = New System.Drawing.Point(169, 171)
        Me.iplabel3.Name = "iplabel3"
        Me.iplabel3.Size = New System.Drawing.Size(12, 25)
        Me.iplabel3.Text = "."
        '
        'portno_label
        '
        Me.portno_label.BackColor = System.Drawing.Color.MintCream
        Me.portno_label.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.portno_label.ForeColor = System.Drawing.Color.Black
        Me.portno_label.Location = New System.Drawing.Point(15, 194)
        Me.portno_label.Name = "portno_label"
        Me.portno_label.Size = New System.Drawing.Size(57, 25)
        Me.portno_label.Text = "Port"
        '
        'port_text
        '
        Me.port_text.BackColor = System.Drawing.Color.White
        Me.port_text.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular)
        Me.port_text.Location = New System.Drawing.Point(17, 213)
        Me.port_text.MaxLength = 5
        Me.port_text.Name = "port_text"
        Me.port_text.Size = New System.Drawing.Size(76, 29)
        Me.port_text.TabIndex = 4
        Me.port_text.Text = "8501"
        '
        'light_combo
        '
        Me.light_combo.Location = New System.Drawing.Point(17, 56)
        Me.light_combo.Name = "light_combo"
        Me.light_combo.Size = New System.Drawing.Size(64, 20)
        Me.light_combo.TabIndex = 104
        Me.light_combo.TabStop = False
        Me.light_combo.Text = "illumination"
        '
        'small_combo
        '
        Me.small_combo.Location = New System.Drawing.Point(89, 56)
        Me.small_combo.Name = "small_combo"
        Me.small_combo.Size = New System.Drawing.Size(134, 20)
        Me.small_combo.TabIndex = 105
        Me.small_combo.TabStop = False
        Me.small_combo.Text = "small size QR/DM"
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.MintCream
        Me.TextBox1.Enabled = False
        Me.TextBox1.Location = New System.Drawing.Point(6, 40)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(227, 67)
        Me.TextBox1.TabIndex = 106
        Me.TextBox1.TabStop = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.MintCream
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(14, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(133, 20)
        Me.Label2.Text = "Read setting"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'title_label
        '
        Me.title_label.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.title_label.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular)
        Me.title_label.ForeColor = System.Drawing.Color.White
        Me.title_label.Location = New System.Drawing.Point(0, 0)
        Me.title_label.Name = "title_label"
        Me.title_label.Size = New System.Drawing.Size(240, 30)
        Me.title_label.Text = "BT KV Wedge"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.MintCream
        Me.Label3.Location = New System.Drawing.Point(17, 81)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 20)
        Me.Label3.Text = "terminater"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ComboBox1
        '
        Me.ComboBox1.Items.Add("CR")
        Me.ComboBox1.Items.Add("CR+LF")
        Me.ComboBox1.Items.Add("LF")
        Me.ComboBox1.Items.Add("Tab")
        Me.ComboBox1.Items.Add("None")
        Me.ComboBox1.Location = New System.Drawing.Point(93, 78)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(126, 23)
        Me.ComboBox1.TabIndex = 118
        Me.ComboBox1.TabStop = False
        '
        'dm_text
        '
        Me.dm_text.BackColor = System.Drawing.Color.White
        Me.dm_text.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular)
        Me.dm_text.Location = New System.Drawing.Point(124, 213)
        Me.dm_text.MaxLength = 5
        Me.dm_text.Name = "dm_text"
        Me.dm_text.Size = New System.Drawing.Size(76, 29)
        Me.dm_text.TabIndex = 5
        Me.dm_text.Text = "11000"
        '
        'dmno_label
        '
        Me.dmno_label.BackColor = System.Drawing.Color.MintCream
        Me.dmno_label.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.dmno_label.ForeColor = System.Drawing.Color.Black
        Me.dmno_label.Location = New System.Drawing.Point(122, 194)
        Me.dmno_label.Name = "dmno_label"
        Me.dmno_label.Size = New System.Drawing.Size(57, 25)
        Me.dmno_label.Text = "DM"
        '
        'user_setting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.MintCream
        Me.ClientSize = New System.Drawing.Size(238, 295)
        Me.Controls.Add(Me.dm_text)
        Me.Controls.Add(Me.dmno_label)
        Me.Controls.Add(Me.port_text)
        Me.Controls.Add(Me.iptext4)
        Me.Controls.Add(Me.iptext3)
        Me.Controls.Add(Me.iptext2)
        Me.Controls.Add(Me.iptext1)
        Me.Controls.Add(Me.iplabel3)
        Me.Controls.Add(Me.iplabel2)
        Me.Controls.Add(Me.iplabel1)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.small_combo)
        Me.Controls.Add(Me.light_combo)
        Me.Controls.Add(Me.end_button)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.host_label)
        Me.Controls.Add(Me.portno_label)
        Me.Controls.Add(Me.title_label)
        Me.Controls.Add(Me.back_text2)
        Me.KeyPreview = True
        Me.Name = "user_setting"
        Me.Text = "user_setting"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents end_button As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents back_text2 As System.Windows.Forms.TextBox
    Friend WithEvents host_label As System.Windows.Forms.Label
    Friend WithEvents iptext1 As System.Windows.Forms.TextBox
    Friend WithEvents iptext2 As System.Windows.Forms.TextBox
    Friend WithEvents iptext3 As System.Windows.Forms.TextBox
    Friend WithEvents iptext4 As System.Windows.Forms.TextBox
    Friend WithEvents iplabel1 As System.Windows.Forms.Label
    Friend WithEvents iplabel2 As System.Windows.Forms.Label
    Friend WithEvents iplabel3 As System.Windows.Forms.Label
    Friend WithEvents portno_label As System.Windows.Forms.Label
    Friend WithEvents port_text As System.Windows.Forms.TextBox
    Friend WithEvents light_combo As System.Windows.Forms.CheckBox
    Friend WithEvents small_combo As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents title_label As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents dm_text As System.Windows.Forms.TextBox
    Friend WithEvents dmno_label As System.Windows.Forms.Label
End Class
