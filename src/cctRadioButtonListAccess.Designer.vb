Partial Class cctRadioButtonListAccess
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents lblCaption As System.Windows.Forms.Label

    'コンポーネント デザイナで必要です。
    'コンポーネント デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Private Sub InitializeComponent()
        Me.lblCaption = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblCaption
        '
        Me.lblCaption.AutoSize = True
        Me.lblCaption.Location = New System.Drawing.Point(3, 3)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(103, 12)
        Me.lblCaption.TabIndex = 0
        Me.lblCaption.Text = "cctRadioButtonList"
        '
        'cctRadioButtonList
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Controls.Add(Me.lblCaption)
        Me.Name = "cctRadioButtonList"
        Me.Size = New System.Drawing.Size(117, 20)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
