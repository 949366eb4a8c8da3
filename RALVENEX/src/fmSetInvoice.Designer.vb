<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmSetInvoice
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtBNo = New System.Windows.Forms.TextBox()
        Me.cmdNum1 = New System.Windows.Forms.Button()
        Me.cmdNum2 = New System.Windows.Forms.Button()
        Me.cmdNum3 = New System.Windows.Forms.Button()
        Me.cmdNum4 = New System.Windows.Forms.Button()
        Me.cmdNum5 = New System.Windows.Forms.Button()
        Me.cmdNum0 = New System.Windows.Forms.Button()
        Me.cmdNum9 = New System.Windows.Forms.Button()
        Me.cmdNum8 = New System.Windows.Forms.Button()
        Me.cmdNum7 = New System.Windows.Forms.Button()
        Me.cmdNum6 = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdNoBNo = New System.Windows.Forms.Button()
        Me.cmdBNo = New System.Windows.Forms.Button()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label1.Location = New System.Drawing.Point(32, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 27)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "統一編號"
        '
        'txtBNo
        '
        Me.txtBNo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtBNo.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.txtBNo.Location = New System.Drawing.Point(173, 30)
        Me.txtBNo.Name = "txtBNo"
        Me.txtBNo.ReadOnly = True
        Me.txtBNo.Size = New System.Drawing.Size(402, 40)
        Me.txtBNo.TabIndex = 1
        '
        'cmdNum1
        '
        Me.cmdNum1.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum1.Location = New System.Drawing.Point(175, 76)
        Me.cmdNum1.Name = "cmdNum1"
        Me.cmdNum1.Size = New System.Drawing.Size(64, 56)
        Me.cmdNum1.TabIndex = 2
        Me.cmdNum1.Text = "1"
        Me.cmdNum1.UseVisualStyleBackColor = True
        '
        'cmdNum2
        '
        Me.cmdNum2.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum2.Location = New System.Drawing.Point(261, 76)
        Me.cmdNum2.Name = "cmdNum2"
        Me.cmdNum2.Size = New System.Drawing.Size(64, 56)
        Me.cmdNum2.TabIndex = 3
        Me.cmdNum2.Text = "2"
        Me.cmdNum2.UseVisualStyleBackColor = True
        '
        'cmdNum3
        '
        Me.cmdNum3.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum3.Location = New System.Drawing.Point(346, 76)
        Me.cmdNum3.Name = "cmdNum3"
        Me.cmdNum3.Size = New System.Drawing.Size(64, 56)
        Me.cmdNum3.TabIndex = 4
        Me.cmdNum3.Text = "3"
        Me.cmdNum3.UseVisualStyleBackColor = True
        '
        'cmdNum4
        '
        Me.cmdNum4.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum4.Location = New System.Drawing.Point(429, 76)
        Me.cmdNum4.Name = "cmdNum4"
        Me.cmdNum4.Size = New System.Drawing.Size(64, 56)
        Me.cmdNum4.TabIndex = 5
        Me.cmdNum4.Text = "4"
        Me.cmdNum4.UseVisualStyleBackColor = True
        '
        'cmdNum5
        '
        Me.cmdNum5.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum5.Location = New System.Drawing.Point(511, 76)
        Me.cmdNum5.Name = "cmdNum5"
        Me.cmdNum5.Size = New System.Drawing.Size(64, 56)
        Me.cmdNum5.TabIndex = 6
        Me.cmdNum5.Text = "5"
        Me.cmdNum5.UseVisualStyleBackColor = True
        '
        'cmdNum0
        '
        Me.cmdNum0.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum0.Location = New System.Drawing.Point(511, 148)
        Me.cmdNum0.Name = "cmdNum0"
        Me.cmdNum0.Size = New System.Drawing.Size(64, 56)
        Me.cmdNum0.TabIndex = 11
        Me.cmdNum0.Text = "0"
        Me.cmdNum0.UseVisualStyleBackColor = True
        '
        'cmdNum9
        '
        Me.cmdNum9.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum9.Location = New System.Drawing.Point(429, 148)
        Me.cmdNum9.Name = "cmdNum9"
        Me.cmdNum9.Size = New System.Drawing.Size(64, 56)
        Me.cmdNum9.TabIndex = 10
        Me.cmdNum9.Text = "9"
        Me.cmdNum9.UseVisualStyleBackColor = True
        '
        'cmdNum8
        '
        Me.cmdNum8.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum8.Location = New System.Drawing.Point(346, 148)
        Me.cmdNum8.Name = "cmdNum8"
        Me.cmdNum8.Size = New System.Drawing.Size(64, 56)
        Me.cmdNum8.TabIndex = 9
        Me.cmdNum8.Text = "8"
        Me.cmdNum8.UseVisualStyleBackColor = True
        '
        'cmdNum7
        '
        Me.cmdNum7.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum7.Location = New System.Drawing.Point(261, 148)
        Me.cmdNum7.Name = "cmdNum7"
        Me.cmdNum7.Size = New System.Drawing.Size(64, 56)
        Me.cmdNum7.TabIndex = 8
        Me.cmdNum7.Text = "7"
        Me.cmdNum7.UseVisualStyleBackColor = True
        '
        'cmdNum6
        '
        Me.cmdNum6.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum6.Location = New System.Drawing.Point(175, 148)
        Me.cmdNum6.Name = "cmdNum6"
        Me.cmdNum6.Size = New System.Drawing.Size(64, 56)
        Me.cmdNum6.TabIndex = 7
        Me.cmdNum6.Text = "6"
        Me.cmdNum6.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(28, 247)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(181, 45)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "回點單畫面"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdNoBNo
        '
        Me.cmdNoBNo.Location = New System.Drawing.Point(456, 247)
        Me.cmdNoBNo.Name = "cmdNoBNo"
        Me.cmdNoBNo.Size = New System.Drawing.Size(181, 45)
        Me.cmdNoBNo.TabIndex = 13
        Me.cmdNoBNo.Text = "不需要統編"
        Me.cmdNoBNo.UseVisualStyleBackColor = True
        '
        'cmdBNo
        '
        Me.cmdBNo.Location = New System.Drawing.Point(242, 247)
        Me.cmdBNo.Name = "cmdBNo"
        Me.cmdBNo.Size = New System.Drawing.Size(181, 45)
        Me.cmdBNo.TabIndex = 14
        Me.cmdBNo.Text = "確定"
        Me.cmdBNo.UseVisualStyleBackColor = True
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(598, 26)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(68, 45)
        Me.cmdClear.TabIndex = 15
        Me.cmdClear.Text = "清除"
        Me.cmdClear.UseVisualStyleBackColor = True
        '
        'fmSetInvoice
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(678, 304)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.cmdBNo)
        Me.Controls.Add(Me.cmdNoBNo)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdNum0)
        Me.Controls.Add(Me.cmdNum9)
        Me.Controls.Add(Me.cmdNum8)
        Me.Controls.Add(Me.cmdNum7)
        Me.Controls.Add(Me.cmdNum6)
        Me.Controls.Add(Me.cmdNum5)
        Me.Controls.Add(Me.cmdNum4)
        Me.Controls.Add(Me.cmdNum3)
        Me.Controls.Add(Me.cmdNum2)
        Me.Controls.Add(Me.cmdNum1)
        Me.Controls.Add(Me.txtBNo)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.Name = "fmSetInvoice"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "fmSetInvoice"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtBNo As System.Windows.Forms.TextBox
    Friend WithEvents cmdNum1 As System.Windows.Forms.Button
    Friend WithEvents cmdNum2 As System.Windows.Forms.Button
    Friend WithEvents cmdNum3 As System.Windows.Forms.Button
    Friend WithEvents cmdNum4 As System.Windows.Forms.Button
    Friend WithEvents cmdNum5 As System.Windows.Forms.Button
    Friend WithEvents cmdNum0 As System.Windows.Forms.Button
    Friend WithEvents cmdNum9 As System.Windows.Forms.Button
    Friend WithEvents cmdNum8 As System.Windows.Forms.Button
    Friend WithEvents cmdNum7 As System.Windows.Forms.Button
    Friend WithEvents cmdNum6 As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdNoBNo As System.Windows.Forms.Button
    Friend WithEvents cmdBNo As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
End Class
