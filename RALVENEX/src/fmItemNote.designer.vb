<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmItemNote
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.chkReserve = New System.Windows.Forms.CheckBox()
        Me.chkShowSeatNo = New System.Windows.Forms.CheckBox()
        Me.cmdKB = New System.Windows.Forms.Button()
        Me.txtMenuNote = New System.Windows.Forms.TextBox()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.plItem = New System.Windows.Forms.Panel()
        Me.chkNote = New System.Windows.Forms.CheckBox()
        Me.plSeat = New System.Windows.Forms.Panel()
        Me.cmdSeat = New System.Windows.Forms.Button()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.Panel1.SuspendLayout()
        Me.plItem.SuspendLayout()
        Me.plSeat.SuspendLayout()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmdCancel)
        Me.Panel1.Controls.Add(Me.cmdOK)
        Me.Panel1.Controls.Add(Me.chkReserve)
        Me.Panel1.Controls.Add(Me.chkShowSeatNo)
        Me.Panel1.Controls.Add(Me.cmdKB)
        Me.Panel1.Controls.Add(Me.txtMenuNote)
        Me.Panel1.Controls.Add(Me.cmdCopy)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(626, 56)
        Me.Panel1.TabIndex = 1
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(416, 7)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(95, 47)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "取消"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdOK.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(517, 7)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(94, 46)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "確定"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'chkReserve
        '
        Me.chkReserve.AutoSize = True
        Me.chkReserve.Location = New System.Drawing.Point(380, 36)
        Me.chkReserve.Name = "chkReserve"
        Me.chkReserve.Size = New System.Drawing.Size(59, 20)
        Me.chkReserve.TabIndex = 4
        Me.chkReserve.Text = "保留"
        Me.chkReserve.UseVisualStyleBackColor = True
        Me.chkReserve.Visible = False
        '
        'chkShowSeatNo
        '
        Me.chkShowSeatNo.AutoSize = True
        Me.chkShowSeatNo.Location = New System.Drawing.Point(420, 36)
        Me.chkShowSeatNo.Name = "chkShowSeatNo"
        Me.chkShowSeatNo.Size = New System.Drawing.Size(91, 20)
        Me.chkShowSeatNo.TabIndex = 3
        Me.chkShowSeatNo.Text = "顯示座次"
        Me.chkShowSeatNo.UseVisualStyleBackColor = True
        Me.chkShowSeatNo.Visible = False
        '
        'cmdKB
        '
        Me.cmdKB.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKB.Location = New System.Drawing.Point(339, 28)
        Me.cmdKB.Name = "cmdKB"
        Me.cmdKB.Size = New System.Drawing.Size(52, 36)
        Me.cmdKB.TabIndex = 2
        Me.cmdKB.Text = "附加說明"
        Me.cmdKB.UseVisualStyleBackColor = True
        Me.cmdKB.Visible = True
        '
        'txtMenuNote
        '
        Me.txtMenuNote.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtMenuNote.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.txtMenuNote.Location = New System.Drawing.Point(12, 12)
        Me.txtMenuNote.Name = "txtMenuNote"
        Me.txtMenuNote.ReadOnly = True
        Me.txtMenuNote.Size = New System.Drawing.Size(298, 30)
        Me.txtMenuNote.TabIndex = 1
        '
        'cmdCopy
        '
        Me.cmdCopy.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCopy.Location = New System.Drawing.Point(304, 36)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(52, 36)
        Me.cmdCopy.TabIndex = 0
        Me.cmdCopy.Text = "Copy"
        Me.cmdCopy.UseVisualStyleBackColor = True
        Me.cmdCopy.Visible = False
        '
        'plItem
        '
        Me.plItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.plItem.Controls.Add(Me.chkNote)
        Me.plItem.Location = New System.Drawing.Point(0, 62)
        Me.plItem.Name = "plItem"
        Me.plItem.Size = New System.Drawing.Size(625, 463)
        Me.plItem.TabIndex = 2
        '
        'chkNote
        '
        Me.chkNote.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.chkNote.Location = New System.Drawing.Point(12, 17)
        Me.chkNote.Name = "chkNote"
        Me.chkNote.Size = New System.Drawing.Size(97, 33)
        Me.chkNote.TabIndex = 0
        Me.chkNote.Text = "chkNote"
        Me.chkNote.UseVisualStyleBackColor = True
        Me.chkNote.Visible = False
        '
        'plSeat
        '
        Me.plSeat.Controls.Add(Me.cmdSeat)
        Me.plSeat.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.plSeat.Location = New System.Drawing.Point(0, 525)
        Me.plSeat.Name = "plSeat"
        Me.plSeat.Size = New System.Drawing.Size(626, 12)
        Me.plSeat.TabIndex = 3
        '
        'cmdSeat
        '
        Me.cmdSeat.Location = New System.Drawing.Point(12, 24)
        Me.cmdSeat.Name = "cmdSeat"
        Me.cmdSeat.Size = New System.Drawing.Size(117, 31)
        Me.cmdSeat.TabIndex = 0
        Me.cmdSeat.Text = "cmdSeat"
        Me.cmdSeat.UseVisualStyleBackColor = True
        Me.cmdSeat.Visible = False
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.SetAutoResize(Me, True)
        '
        'fmItemNote
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(626, 537)
        Me.ControlBox = False
        Me.Controls.Add(Me.plSeat)
        Me.Controls.Add(Me.plItem)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fmItemNote"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "fmItemNoe"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.plItem.ResumeLayout(False)
        Me.plSeat.ResumeLayout(False)
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents chkReserve As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowSeatNo As System.Windows.Forms.CheckBox
    Friend WithEvents cmdKB As System.Windows.Forms.Button
    Friend WithEvents txtMenuNote As System.Windows.Forms.TextBox
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents plItem As System.Windows.Forms.Panel
    Friend WithEvents plSeat As System.Windows.Forms.Panel
    Friend WithEvents chkNote As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSeat As System.Windows.Forms.Button
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
End Class
