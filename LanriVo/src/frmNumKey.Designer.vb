<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNumKey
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
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.txtKey = New System.Windows.Forms.TextBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmdNum00 = New System.Windows.Forms.Button()
        Me.cmdNum0 = New System.Windows.Forms.Button()
        Me.cmdNum3 = New System.Windows.Forms.Button()
        Me.cmdNum2 = New System.Windows.Forms.Button()
        Me.cmdNum1 = New System.Windows.Forms.Button()
        Me.cmdNum6 = New System.Windows.Forms.Button()
        Me.cmdNum5 = New System.Windows.Forms.Button()
        Me.cmdNum4 = New System.Windows.Forms.Button()
        Me.cmdNum9 = New System.Windows.Forms.Button()
        Me.cmdNum8 = New System.Windows.Forms.Button()
        Me.cmdNum7 = New System.Windows.Forms.Button()
        Me.pnlBottom.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBottom
        '
        Me.pnlBottom.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.pnlBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBottom.Controls.Add(Me.lblMsg)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 438)
        Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(405, 41)
        Me.pnlBottom.TabIndex = 1
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMsg.Location = New System.Drawing.Point(8, 3)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(389, 35)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlMain.Controls.Add(Me.txtKey)
        Me.pnlMain.Controls.Add(Me.Panel2)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(405, 479)
        Me.pnlMain.TabIndex = 3
        '
        'txtKey
        '
        Me.txtKey.Font = New System.Drawing.Font("新細明體", 36.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.txtKey.Location = New System.Drawing.Point(9, 4)
        Me.txtKey.Name = "txtKey"
        Me.txtKey.Size = New System.Drawing.Size(386, 65)
        Me.txtKey.TabIndex = 0
        Me.txtKey.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.cmdOK)
        Me.Panel2.Controls.Add(Me.cmdExit)
        Me.Panel2.Controls.Add(Me.cmdBack)
        Me.Panel2.Controls.Add(Me.cmdClear)
        Me.Panel2.Controls.Add(Me.cmdNum00)
        Me.Panel2.Controls.Add(Me.cmdNum0)
        Me.Panel2.Controls.Add(Me.cmdNum3)
        Me.Panel2.Controls.Add(Me.cmdNum2)
        Me.Panel2.Controls.Add(Me.cmdNum1)
        Me.Panel2.Controls.Add(Me.cmdNum6)
        Me.Panel2.Controls.Add(Me.cmdNum5)
        Me.Panel2.Controls.Add(Me.cmdNum4)
        Me.Panel2.Controls.Add(Me.cmdNum9)
        Me.Panel2.Controls.Add(Me.cmdNum8)
        Me.Panel2.Controls.Add(Me.cmdNum7)
        Me.Panel2.Location = New System.Drawing.Point(9, 75)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(389, 356)
        Me.Panel2.TabIndex = 13
        '
        'cmdOK
        '
        Me.cmdOK.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(293, 181)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(91, 173)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.TabStop = False
        Me.cmdOK.Text = "確認"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdExit.Location = New System.Drawing.Point(293, 92)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(91, 84)
        Me.cmdExit.TabIndex = 14
        Me.cmdExit.TabStop = False
        Me.cmdExit.Text = "離開"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdBack
        '
        Me.cmdBack.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdBack.Location = New System.Drawing.Point(293, 3)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(91, 84)
        Me.cmdBack.TabIndex = 13
        Me.cmdBack.TabStop = False
        Me.cmdBack.Text = "←"
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'cmdClear
        '
        Me.cmdClear.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdClear.Location = New System.Drawing.Point(196, 270)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(91, 84)
        Me.cmdClear.TabIndex = 16
        Me.cmdClear.Text = "清除"
        Me.cmdClear.UseVisualStyleBackColor = True
        '
        'cmdNum00
        '
        Me.cmdNum00.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum00.Location = New System.Drawing.Point(99, 270)
        Me.cmdNum00.Name = "cmdNum00"
        Me.cmdNum00.Size = New System.Drawing.Size(91, 84)
        Me.cmdNum00.TabIndex = 2
        Me.cmdNum00.TabStop = False
        Me.cmdNum00.Text = "."
        Me.cmdNum00.UseVisualStyleBackColor = True
        '
        'cmdNum0
        '
        Me.cmdNum0.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum0.Location = New System.Drawing.Point(3, 270)
        Me.cmdNum0.Name = "cmdNum0"
        Me.cmdNum0.Size = New System.Drawing.Size(91, 84)
        Me.cmdNum0.TabIndex = 3
        Me.cmdNum0.TabStop = False
        Me.cmdNum0.Text = "0"
        Me.cmdNum0.UseVisualStyleBackColor = True
        '
        'cmdNum3
        '
        Me.cmdNum3.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum3.Location = New System.Drawing.Point(196, 181)
        Me.cmdNum3.Name = "cmdNum3"
        Me.cmdNum3.Size = New System.Drawing.Size(91, 84)
        Me.cmdNum3.TabIndex = 6
        Me.cmdNum3.TabStop = False
        Me.cmdNum3.Text = "3"
        Me.cmdNum3.UseVisualStyleBackColor = True
        '
        'cmdNum2
        '
        Me.cmdNum2.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum2.Location = New System.Drawing.Point(99, 181)
        Me.cmdNum2.Name = "cmdNum2"
        Me.cmdNum2.Size = New System.Drawing.Size(91, 84)
        Me.cmdNum2.TabIndex = 5
        Me.cmdNum2.TabStop = False
        Me.cmdNum2.Text = "2"
        Me.cmdNum2.UseVisualStyleBackColor = True
        '
        'cmdNum1
        '
        Me.cmdNum1.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum1.Location = New System.Drawing.Point(3, 181)
        Me.cmdNum1.Name = "cmdNum1"
        Me.cmdNum1.Size = New System.Drawing.Size(91, 84)
        Me.cmdNum1.TabIndex = 4
        Me.cmdNum1.TabStop = False
        Me.cmdNum1.Text = "1"
        Me.cmdNum1.UseVisualStyleBackColor = True
        '
        'cmdNum6
        '
        Me.cmdNum6.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum6.Location = New System.Drawing.Point(196, 92)
        Me.cmdNum6.Name = "cmdNum6"
        Me.cmdNum6.Size = New System.Drawing.Size(91, 84)
        Me.cmdNum6.TabIndex = 9
        Me.cmdNum6.TabStop = False
        Me.cmdNum6.Text = "6"
        Me.cmdNum6.UseVisualStyleBackColor = True
        '
        'cmdNum5
        '
        Me.cmdNum5.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum5.Location = New System.Drawing.Point(99, 92)
        Me.cmdNum5.Name = "cmdNum5"
        Me.cmdNum5.Size = New System.Drawing.Size(91, 84)
        Me.cmdNum5.TabIndex = 8
        Me.cmdNum5.TabStop = False
        Me.cmdNum5.Text = "5"
        Me.cmdNum5.UseVisualStyleBackColor = True
        '
        'cmdNum4
        '
        Me.cmdNum4.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum4.Location = New System.Drawing.Point(3, 92)
        Me.cmdNum4.Name = "cmdNum4"
        Me.cmdNum4.Size = New System.Drawing.Size(91, 84)
        Me.cmdNum4.TabIndex = 7
        Me.cmdNum4.TabStop = False
        Me.cmdNum4.Text = "4"
        Me.cmdNum4.UseVisualStyleBackColor = True
        '
        'cmdNum9
        '
        Me.cmdNum9.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum9.Location = New System.Drawing.Point(196, 3)
        Me.cmdNum9.Name = "cmdNum9"
        Me.cmdNum9.Size = New System.Drawing.Size(91, 84)
        Me.cmdNum9.TabIndex = 12
        Me.cmdNum9.TabStop = False
        Me.cmdNum9.Text = "9"
        Me.cmdNum9.UseVisualStyleBackColor = True
        '
        'cmdNum8
        '
        Me.cmdNum8.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum8.Location = New System.Drawing.Point(99, 3)
        Me.cmdNum8.Name = "cmdNum8"
        Me.cmdNum8.Size = New System.Drawing.Size(91, 84)
        Me.cmdNum8.TabIndex = 11
        Me.cmdNum8.TabStop = False
        Me.cmdNum8.Text = "8"
        Me.cmdNum8.UseVisualStyleBackColor = True
        '
        'cmdNum7
        '
        Me.cmdNum7.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum7.Location = New System.Drawing.Point(2, 3)
        Me.cmdNum7.Name = "cmdNum7"
        Me.cmdNum7.Size = New System.Drawing.Size(91, 84)
        Me.cmdNum7.TabIndex = 10
        Me.cmdNum7.TabStop = False
        Me.cmdNum7.Text = "7"
        Me.cmdNum7.UseVisualStyleBackColor = True
        '
        'frmNumKey
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(405, 479)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlMain)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.Name = "frmNumKey"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "fmNumKey"
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdNum00 As System.Windows.Forms.Button
    Friend WithEvents cmdNum0 As System.Windows.Forms.Button
    Friend WithEvents cmdNum3 As System.Windows.Forms.Button
    Friend WithEvents cmdNum2 As System.Windows.Forms.Button
    Friend WithEvents cmdNum1 As System.Windows.Forms.Button
    Friend WithEvents cmdNum6 As System.Windows.Forms.Button
    Friend WithEvents cmdNum5 As System.Windows.Forms.Button
    Friend WithEvents cmdNum4 As System.Windows.Forms.Button
    Friend WithEvents cmdNum9 As System.Windows.Forms.Button
    Friend WithEvents cmdNum8 As System.Windows.Forms.Button
    Friend WithEvents cmdNum7 As System.Windows.Forms.Button
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
End Class
