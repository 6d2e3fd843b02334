<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class b_wedge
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
        Me.title_label = New System.Windows.Forms.Label
        Me.code_label = New System.Windows.Forms.Label
        Me.setting_button = New System.Windows.Forms.Button
        Me.SuspendLayout()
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
        'code_label
        '
        Me.code_label.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.code_label.Location = New System.Drawing.Point(6, 60)
        Me.code_label.Name = "code_label"
        Me.code_label.Size = New System.Drawing.Size(227, 120)
        Me.code_label.Text = ""
        '
        'setting_button
        '
        Me.setting_button.BackColor = System.Drawing.Color.PaleGreen
        Me.setting_button.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.setting_button.Location = New System.Drawing.Point(70, 240)
        Me.setting_button.Name = "setting_button"
        Me.setting_button.Size = New System.Drawing.Size(100, 30)
        Me.setting_button.TabIndex = 0
        Me.setting_button.Text = "Setting"
        '
        'b_wedge
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(238, 295)
        Me.Controls.Add(Me.setting_button)
        Me.Controls.Add(Me.code_label)
        Me.Controls.Add(Me.title_label)
        Me.KeyPreview = True
        Me.Name = "b_wedge"
        Me.Text = "BT KV Wedge"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents title_label As System.Windows.Forms.Label
    Friend WithEvents code_label As System.Windows.Forms.Label
    Friend WithEvents setting_button As System.Windows.Forms.Button
End Class
