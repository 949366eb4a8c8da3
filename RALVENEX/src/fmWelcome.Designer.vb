<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmWelcome
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.picImage = New System.Windows.Forms.PictureBox()
        Me.cmdTblType1 = New System.Windows.Forms.Button()
        Me.cmdTblType2 = New System.Windows.Forms.Button()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.lblExitL = New System.Windows.Forms.Label()
        Me.lblExitR = New System.Windows.Forms.Label()
        Me.cmdSysTest = New System.Windows.Forms.Button()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.cmdMPO_Pick1 = New System.Windows.Forms.Button()
        Me.cmdMPO_Pick2 = New System.Windows.Forms.Button()
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picImage
        '
        Me.picImage.Location = New System.Drawing.Point(55, 60)
        Me.picImage.Name = "picImage"
        Me.picImage.Size = New System.Drawing.Size(607, 369)
        Me.picImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picImage.TabIndex = 0
        Me.picImage.TabStop = False
        '
        'cmdTblType1
        '
        Me.cmdTblType1.BackColor = System.Drawing.Color.Yellow
        Me.cmdTblType1.FlatAppearance.BorderSize = 0
        Me.cmdTblType1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdTblType1.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdTblType1.Location = New System.Drawing.Point(146, 449)
        Me.cmdTblType1.Name = "cmdTblType1"
        Me.cmdTblType1.Size = New System.Drawing.Size(160, 83)
        Me.cmdTblType1.TabIndex = 1
        Me.cmdTblType1.TabStop = False
        Me.cmdTblType1.Text = "內用"
        Me.cmdTblType1.UseVisualStyleBackColor = False
        '
        'cmdTblType2
        '
        Me.cmdTblType2.BackColor = System.Drawing.Color.Yellow
        Me.cmdTblType2.FlatAppearance.BorderSize = 0
        Me.cmdTblType2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdTblType2.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdTblType2.Location = New System.Drawing.Point(397, 449)
        Me.cmdTblType2.Name = "cmdTblType2"
        Me.cmdTblType2.Size = New System.Drawing.Size(160, 83)
        Me.cmdTblType2.TabIndex = 2
        Me.cmdTblType2.TabStop = False
        Me.cmdTblType2.Text = "外帶"
        Me.cmdTblType2.UseVisualStyleBackColor = False
        '
        'lblExitL
        '
        Me.lblExitL.Location = New System.Drawing.Point(2, 9)
        Me.lblExitL.Name = "lblExitL"
        Me.lblExitL.Size = New System.Drawing.Size(103, 46)
        Me.lblExitL.TabIndex = 5
        '
        'lblExitR
        '
        Me.lblExitR.Location = New System.Drawing.Point(610, 9)
        Me.lblExitR.Name = "lblExitR"
        Me.lblExitR.Size = New System.Drawing.Size(103, 46)
        Me.lblExitR.TabIndex = 6
        '
        'cmdSysTest
        '
        Me.cmdSysTest.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdSysTest.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdSysTest.Location = New System.Drawing.Point(26, 638)
        Me.cmdSysTest.Name = "cmdSysTest"
        Me.cmdSysTest.Size = New System.Drawing.Size(114, 41)
        Me.cmdSysTest.TabIndex = 7
        Me.cmdSysTest.TabStop = False
        Me.cmdSysTest.Text = "系統檢測"
        Me.cmdSysTest.UseVisualStyleBackColor = False
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.Location = New System.Drawing.Point(141, 645)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(198, 34)
        Me.lblVersion.TabIndex = 8
        Me.lblVersion.Text = "[R.1001]"
        '
        'cmdMPO_Pick1
        '
        Me.cmdMPO_Pick1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdMPO_Pick1.FlatAppearance.BorderSize = 0
        Me.cmdMPO_Pick1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdMPO_Pick1.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdMPO_Pick1.Location = New System.Drawing.Point(146, 555)
        Me.cmdMPO_Pick1.Name = "cmdMPO_Pick1"
        Me.cmdMPO_Pick1.Size = New System.Drawing.Size(160, 61)
        Me.cmdMPO_Pick1.TabIndex = 9
        Me.cmdMPO_Pick1.TabStop = False
        Me.cmdMPO_Pick1.Text = "預點取貨(內用)"
        Me.cmdMPO_Pick1.UseVisualStyleBackColor = False
        Me.cmdMPO_Pick1.Visible = False
        '
        'cmdMPO_Pick2
        '
        Me.cmdMPO_Pick2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdMPO_Pick2.FlatAppearance.BorderSize = 0
        Me.cmdMPO_Pick2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdMPO_Pick2.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdMPO_Pick2.Location = New System.Drawing.Point(397, 555)
        Me.cmdMPO_Pick2.Name = "cmdMPO_Pick2"
        Me.cmdMPO_Pick2.Size = New System.Drawing.Size(160, 61)
        Me.cmdMPO_Pick2.TabIndex = 10
        Me.cmdMPO_Pick2.TabStop = False
        Me.cmdMPO_Pick2.Text = "預點取貨(外賣)"
        Me.cmdMPO_Pick2.UseVisualStyleBackColor = False
        Me.cmdMPO_Pick2.Visible = False
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.SetAutoResize(Me, True)
        '
        'fmWelcome
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(716, 700)
        Me.Controls.Add(Me.cmdMPO_Pick2)
        Me.Controls.Add(Me.cmdMPO_Pick1)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.cmdSysTest)
        Me.Controls.Add(Me.lblExitR)
        Me.Controls.Add(Me.lblExitL)
        Me.Controls.Add(Me.cmdTblType2)
        Me.Controls.Add(Me.cmdTblType1)
        Me.Controls.Add(Me.picImage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "fmWelcome"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "fmWelcome"
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picImage As System.Windows.Forms.PictureBox
    Friend WithEvents cmdTblType1 As System.Windows.Forms.Button
    Friend WithEvents cmdTblType2 As System.Windows.Forms.Button
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents lblExitL As System.Windows.Forms.Label
    Friend WithEvents lblExitR As System.Windows.Forms.Label
    Friend WithEvents cmdSysTest As System.Windows.Forms.Button
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents cmdMPO_Pick1 As System.Windows.Forms.Button
    Friend WithEvents cmdMPO_Pick2 As System.Windows.Forms.Button
End Class
