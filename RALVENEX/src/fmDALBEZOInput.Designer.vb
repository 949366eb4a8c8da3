<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmDALBEZOInput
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
        Me.v = New System.Windows.Forms.Panel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.txtQty = New System.Windows.Forms.TextBox()
        Me.txtItemDscp = New System.Windows.Forms.TextBox()
        Me.picItemImg = New System.Windows.Forms.PictureBox()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.txtItemNote = New System.Windows.Forms.TextBox()
        Me.cmdItemNote = New System.Windows.Forms.Button()
        Me.lbl01 = New System.Windows.Forms.Label()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdMinus = New System.Windows.Forms.Button()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnlMain.SuspendLayout()
        Me.v.SuspendLayout()
        CType(Me.picItemImg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlMain.Controls.Add(Me.v)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(682, 662)
        Me.pnlMain.TabIndex = 3
        '
        'v
        '
        Me.v.BackColor = System.Drawing.Color.AliceBlue
        Me.v.Controls.Add(Me.cmdOK)
        Me.v.Controls.Add(Me.txtQty)
        Me.v.Controls.Add(Me.txtItemDscp)
        Me.v.Controls.Add(Me.picItemImg)
        Me.v.Controls.Add(Me.cmdExit)
        Me.v.Controls.Add(Me.txtItemNote)
        Me.v.Controls.Add(Me.cmdItemNote)
        Me.v.Controls.Add(Me.lbl01)
        Me.v.Controls.Add(Me.cmdAdd)
        Me.v.Controls.Add(Me.cmdMinus)
        Me.v.Location = New System.Drawing.Point(1, 1)
        Me.v.Name = "v"
        Me.v.Size = New System.Drawing.Size(678, 658)
        Me.v.TabIndex = 0
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Font = New System.Drawing.Font("新細明體", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(518, 26)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(105, 57)
        Me.cmdOK.TabIndex = 84
        Me.cmdOK.Text = "確定"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'txtQty
        '
        Me.txtQty.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtQty.Font = New System.Drawing.Font("Arial", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtQty.ForeColor = System.Drawing.Color.Blue
        Me.txtQty.Location = New System.Drawing.Point(235, 20)
        Me.txtQty.Name = "txtQty"
        Me.txtQty.ReadOnly = True
        Me.txtQty.Size = New System.Drawing.Size(184, 63)
        Me.txtQty.TabIndex = 83
        Me.txtQty.Text = "1"
        Me.txtQty.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtItemDscp
        '
        Me.txtItemDscp.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtItemDscp.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.txtItemDscp.Location = New System.Drawing.Point(11, 522)
        Me.txtItemDscp.Multiline = True
        Me.txtItemDscp.Name = "txtItemDscp"
        Me.txtItemDscp.Size = New System.Drawing.Size(658, 127)
        Me.txtItemDscp.TabIndex = 82
        Me.txtItemDscp.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtItemDscp.Visible = False
        '
        'picItemImg
        '
        Me.picItemImg.Location = New System.Drawing.Point(136, 226)
        Me.picItemImg.Name = "picItemImg"
        Me.picItemImg.Size = New System.Drawing.Size(421, 290)
        Me.picItemImg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picItemImg.TabIndex = 81
        Me.picItemImg.TabStop = False
        Me.picItemImg.Visible = False
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdExit.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdExit.Location = New System.Drawing.Point(518, 107)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(105, 44)
        Me.cmdExit.TabIndex = 14
        Me.cmdExit.TabStop = False
        Me.cmdExit.Text = "取消"
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'txtItemNote
        '
        Me.txtItemNote.Font = New System.Drawing.Font("新細明體", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.txtItemNote.Location = New System.Drawing.Point(147, 184)
        Me.txtItemNote.Name = "txtItemNote"
        Me.txtItemNote.Size = New System.Drawing.Size(410, 36)
        Me.txtItemNote.TabIndex = 13
        '
        'cmdItemNote
        '
        Me.cmdItemNote.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdItemNote.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdItemNote.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdItemNote.Location = New System.Drawing.Point(38, 175)
        Me.cmdItemNote.Name = "cmdItemNote"
        Me.cmdItemNote.Size = New System.Drawing.Size(103, 45)
        Me.cmdItemNote.TabIndex = 12
        Me.cmdItemNote.TabStop = False
        Me.cmdItemNote.Text = "口味要求"
        Me.cmdItemNote.UseVisualStyleBackColor = False
        '
        'lbl01
        '
        Me.lbl01.AutoSize = True
        Me.lbl01.Font = New System.Drawing.Font("新細明體", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lbl01.ForeColor = System.Drawing.Color.Blue
        Me.lbl01.Location = New System.Drawing.Point(83, 42)
        Me.lbl01.Name = "lbl01"
        Me.lbl01.Size = New System.Drawing.Size(135, 24)
        Me.lbl01.TabIndex = 10
        Me.lbl01.Text = "[點餐份數] "
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.Color.White
        Me.cmdAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAdd.Font = New System.Drawing.Font("Arial", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.Location = New System.Drawing.Point(336, 100)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(83, 51)
        Me.cmdAdd.TabIndex = 1
        Me.cmdAdd.TabStop = False
        Me.cmdAdd.Text = "+"
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'cmdMinus
        '
        Me.cmdMinus.BackColor = System.Drawing.Color.White
        Me.cmdMinus.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdMinus.Font = New System.Drawing.Font("Arial", 26.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMinus.Location = New System.Drawing.Point(235, 100)
        Me.cmdMinus.Name = "cmdMinus"
        Me.cmdMinus.Size = New System.Drawing.Size(83, 51)
        Me.cmdMinus.TabIndex = 0
        Me.cmdMinus.TabStop = False
        Me.cmdMinus.Text = "-"
        Me.cmdMinus.UseVisualStyleBackColor = False
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.Enabled = False
        Me.C1SizerLight1.ResizeFonts = False
        Me.C1SizerLight1.SetAutoResize(Me, False)
        '
        'fmDALBEZOInput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(682, 662)
        Me.Controls.Add(Me.pnlMain)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.Name = "fmDALBEZOInput"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.pnlMain.ResumeLayout(False)
        Me.v.ResumeLayout(False)
        Me.v.PerformLayout()
        CType(Me.picItemImg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents v As System.Windows.Forms.Panel
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdMinus As System.Windows.Forms.Button
    Friend WithEvents lbl01 As System.Windows.Forms.Label
    Friend WithEvents cmdItemNote As System.Windows.Forms.Button
    Friend WithEvents txtItemNote As System.Windows.Forms.TextBox
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents txtItemDscp As System.Windows.Forms.TextBox
    Friend WithEvents picItemImg As System.Windows.Forms.PictureBox
    Friend WithEvents txtQty As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
