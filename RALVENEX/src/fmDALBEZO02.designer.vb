<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmDALBEZO02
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
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.pnlMenuType = New System.Windows.Forms.Panel()
        Me.cmdMenuType = New System.Windows.Forms.Button()
        Me.pnlMenuItem = New System.Windows.Forms.Panel()
        Me.cmdItemName = New System.Windows.Forms.Button()
        Me.picItemImg = New System.Windows.Forms.PictureBox()
        Me.cmdMenuItem = New System.Windows.Forms.Button()
        Me.pnlFunc = New System.Windows.Forms.Panel()
        Me.cmdItemNote = New System.Windows.Forms.Button()
        Me.cmdClearItem = New System.Windows.Forms.Button()
        Me.cmdClearAll = New System.Windows.Forms.Button()
        Me.cmdPrevPage = New System.Windows.Forms.Button()
        Me.cmdNextPage = New System.Windows.Forms.Button()
        Me.cmdPayCheck = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.cmdLinePay = New System.Windows.Forms.Button()
        Me.pnlMain.SuspendLayout
        Me.pnlMenuType.SuspendLayout
        Me.pnlMenuItem.SuspendLayout
        CType(Me.picItemImg,System.ComponentModel.ISupportInitialize).BeginInit
        Me.pnlFunc.SuspendLayout
        CType(Me.C1SizerLight1,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        Me.pnlMain.Controls.Add(Me.pnlMenuType)
        Me.pnlMain.Controls.Add(Me.pnlMenuItem)
        Me.pnlMain.Controls.Add(Me.pnlFunc)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(692, 766)
        Me.pnlMain.TabIndex = 3
        '
        'pnlMenuType
        '
        Me.pnlMenuType.BackColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        Me.pnlMenuType.Controls.Add(Me.cmdMenuType)
        Me.pnlMenuType.Location = New System.Drawing.Point(0, 71)
        Me.pnlMenuType.Name = "pnlMenuType"
        Me.pnlMenuType.Size = New System.Drawing.Size(692, 121)
        Me.pnlMenuType.TabIndex = 2
        '
        'cmdMenuType
        '
        Me.cmdMenuType.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer))
        Me.cmdMenuType.Font = New System.Drawing.Font("新細明體", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.cmdMenuType.Location = New System.Drawing.Point(24, 16)
        Me.cmdMenuType.Name = "cmdMenuType"
        Me.cmdMenuType.Size = New System.Drawing.Size(100, 40)
        Me.cmdMenuType.TabIndex = 78
        Me.cmdMenuType.Text = "MenuType"
        Me.cmdMenuType.UseVisualStyleBackColor = false
        '
        'pnlMenuItem
        '
        Me.pnlMenuItem.BackColor = System.Drawing.Color.Blue
        Me.pnlMenuItem.Controls.Add(Me.cmdItemName)
        Me.pnlMenuItem.Controls.Add(Me.picItemImg)
        Me.pnlMenuItem.Controls.Add(Me.cmdMenuItem)
        Me.pnlMenuItem.Location = New System.Drawing.Point(0, 198)
        Me.pnlMenuItem.Name = "pnlMenuItem"
        Me.pnlMenuItem.Size = New System.Drawing.Size(692, 565)
        Me.pnlMenuItem.TabIndex = 1
        '
        'cmdItemName
        '
        Me.cmdItemName.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer), CType(CType(128,Byte),Integer))
        Me.cmdItemName.Font = New System.Drawing.Font("新細明體", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.cmdItemName.Location = New System.Drawing.Point(24, 198)
        Me.cmdItemName.Name = "cmdItemName"
        Me.cmdItemName.Size = New System.Drawing.Size(100, 40)
        Me.cmdItemName.TabIndex = 81
        Me.cmdItemName.Text = "MenuItem"
        Me.cmdItemName.UseVisualStyleBackColor = false
        '
        'picItemImg
        '
        Me.picItemImg.Location = New System.Drawing.Point(24, 88)
        Me.picItemImg.Name = "picItemImg"
        Me.picItemImg.Size = New System.Drawing.Size(106, 58)
        Me.picItemImg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picItemImg.TabIndex = 80
        Me.picItemImg.TabStop = false
        '
        'cmdMenuItem
        '
        Me.cmdMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.cmdMenuItem.Font = New System.Drawing.Font("新細明體", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.cmdMenuItem.Location = New System.Drawing.Point(24, 152)
        Me.cmdMenuItem.Name = "cmdMenuItem"
        Me.cmdMenuItem.Size = New System.Drawing.Size(100, 40)
        Me.cmdMenuItem.TabIndex = 79
        Me.cmdMenuItem.Text = "MenuItem"
        Me.cmdMenuItem.UseVisualStyleBackColor = false
        '
        'pnlFunc
        '
        Me.pnlFunc.BackColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        Me.pnlFunc.Controls.Add(Me.cmdLinePay)
        Me.pnlFunc.Controls.Add(Me.cmdItemNote)
        Me.pnlFunc.Controls.Add(Me.cmdClearItem)
        Me.pnlFunc.Controls.Add(Me.cmdClearAll)
        Me.pnlFunc.Controls.Add(Me.cmdPrevPage)
        Me.pnlFunc.Controls.Add(Me.cmdNextPage)
        Me.pnlFunc.Controls.Add(Me.cmdPayCheck)
        Me.pnlFunc.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFunc.Location = New System.Drawing.Point(0, 0)
        Me.pnlFunc.Name = "pnlFunc"
        Me.pnlFunc.Size = New System.Drawing.Size(692, 68)
        Me.pnlFunc.TabIndex = 0
        '
        'cmdItemNote
        '
        Me.cmdItemNote.BackColor = System.Drawing.Color.Aqua
        Me.cmdItemNote.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdItemNote.Font = New System.Drawing.Font("新細明體", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.cmdItemNote.Location = New System.Drawing.Point(11, 7)
        Me.cmdItemNote.Name = "cmdItemNote"
        Me.cmdItemNote.Size = New System.Drawing.Size(92, 45)
        Me.cmdItemNote.TabIndex = 85
        Me.cmdItemNote.TabStop = false
        Me.cmdItemNote.Text = "口味需求"
        Me.cmdItemNote.UseVisualStyleBackColor = false
        '
        'cmdClearItem
        '
        Me.cmdClearItem.BackColor = System.Drawing.Color.Aqua
        Me.cmdClearItem.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClearItem.Font = New System.Drawing.Font("新細明體", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.cmdClearItem.Location = New System.Drawing.Point(109, 9)
        Me.cmdClearItem.Name = "cmdClearItem"
        Me.cmdClearItem.Size = New System.Drawing.Size(83, 43)
        Me.cmdClearItem.TabIndex = 84
        Me.cmdClearItem.TabStop = false
        Me.cmdClearItem.Text = "刪除項目"
        Me.cmdClearItem.UseVisualStyleBackColor = false
        '
        'cmdClearAll
        '
        Me.cmdClearAll.BackColor = System.Drawing.Color.Aqua
        Me.cmdClearAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClearAll.Font = New System.Drawing.Font("新細明體", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.cmdClearAll.Location = New System.Drawing.Point(198, 9)
        Me.cmdClearAll.Name = "cmdClearAll"
        Me.cmdClearAll.Size = New System.Drawing.Size(83, 43)
        Me.cmdClearAll.TabIndex = 83
        Me.cmdClearAll.TabStop = false
        Me.cmdClearAll.Text = "清除重點"
        Me.cmdClearAll.UseVisualStyleBackColor = false
        '
        'cmdPrevPage
        '
        Me.cmdPrevPage.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer))
        Me.cmdPrevPage.FlatAppearance.BorderSize = 0
        Me.cmdPrevPage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrevPage.Font = New System.Drawing.Font("新細明體", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.cmdPrevPage.Location = New System.Drawing.Point(297, 15)
        Me.cmdPrevPage.Name = "cmdPrevPage"
        Me.cmdPrevPage.Size = New System.Drawing.Size(73, 45)
        Me.cmdPrevPage.TabIndex = 82
        Me.cmdPrevPage.TabStop = false
        Me.cmdPrevPage.Text = "上頁"
        Me.cmdPrevPage.UseVisualStyleBackColor = false
        '
        'cmdNextPage
        '
        Me.cmdNextPage.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer))
        Me.cmdNextPage.FlatAppearance.BorderSize = 0
        Me.cmdNextPage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNextPage.Font = New System.Drawing.Font("新細明體", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.cmdNextPage.Location = New System.Drawing.Point(376, 15)
        Me.cmdNextPage.Name = "cmdNextPage"
        Me.cmdNextPage.Size = New System.Drawing.Size(74, 45)
        Me.cmdNextPage.TabIndex = 81
        Me.cmdNextPage.TabStop = false
        Me.cmdNextPage.Text = "下頁"
        Me.cmdNextPage.UseVisualStyleBackColor = false
        '
        'cmdPayCheck
        '
        Me.cmdPayCheck.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.cmdPayCheck.FlatAppearance.BorderSize = 0
        Me.cmdPayCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPayCheck.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.cmdPayCheck.Location = New System.Drawing.Point(568, 7)
        Me.cmdPayCheck.Name = "cmdPayCheck"
        Me.cmdPayCheck.Size = New System.Drawing.Size(112, 58)
        Me.cmdPayCheck.TabIndex = 80
        Me.cmdPayCheck.TabStop = false
        Me.cmdPayCheck.Text = "按我結帳"
        Me.cmdPayCheck.UseVisualStyleBackColor = false
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(692, 58)
        Me.Panel1.TabIndex = 0
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.Enabled = false
        Me.C1SizerLight1.ResizeFonts = false
        '
        'Timer2
        '
        Me.Timer2.Enabled = true
        '
        'cmdLinePay
        '
        Me.cmdLinePay.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.cmdLinePay.FlatAppearance.BorderSize = 0
        Me.cmdLinePay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdLinePay.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.cmdLinePay.Location = New System.Drawing.Point(471, 7)
        Me.cmdLinePay.Name = "cmdLinePay"
        Me.cmdLinePay.Size = New System.Drawing.Size(91, 58)
        Me.cmdLinePay.TabIndex = 86
        Me.cmdLinePay.TabStop = false
        Me.cmdLinePay.Text = "LinePay"
        Me.cmdLinePay.UseVisualStyleBackColor = false
        Me.cmdLinePay.Visible = false
        '
        'fmDALBEZO02
        '
        Me.C1SizerLight1.SetAutoResize(Me, false)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9!, 16!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.ClientSize = New System.Drawing.Size(692, 766)
        Me.Controls.Add(Me.pnlMain)
        Me.Font = New System.Drawing.Font("新細明體", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = false
        Me.Name = "fmRALVENEX"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "fmMain"
        Me.pnlMain.ResumeLayout(false)
        Me.pnlMenuType.ResumeLayout(false)
        Me.pnlMenuItem.ResumeLayout(false)
        CType(Me.picItemImg,System.ComponentModel.ISupportInitialize).EndInit
        Me.pnlFunc.ResumeLayout(false)
        CType(Me.C1SizerLight1,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents pnlMenuType As System.Windows.Forms.Panel
    Friend WithEvents pnlMenuItem As System.Windows.Forms.Panel
    Friend WithEvents pnlFunc As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdMenuType As System.Windows.Forms.Button
    Friend WithEvents cmdMenuItem As System.Windows.Forms.Button
    Friend WithEvents cmdPrevPage As System.Windows.Forms.Button
    Friend WithEvents cmdNextPage As System.Windows.Forms.Button
    Friend WithEvents cmdPayCheck As System.Windows.Forms.Button
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents cmdClearItem As System.Windows.Forms.Button
    Friend WithEvents cmdClearAll As System.Windows.Forms.Button
    Friend WithEvents cmdItemNote As System.Windows.Forms.Button
    Friend WithEvents picItemImg As System.Windows.Forms.PictureBox
    Friend WithEvents cmdItemName As System.Windows.Forms.Button
    Friend WithEvents cmdLinePay As System.Windows.Forms.Button
End Class
