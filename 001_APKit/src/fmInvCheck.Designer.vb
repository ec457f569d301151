<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmInvCheck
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
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.vsPag = New System.Windows.Forms.Panel()
        Me.pnl1 = New System.Windows.Forms.Panel()
        Me.cmdEnter = New System.Windows.Forms.Button()
        Me.cmdDot = New System.Windows.Forms.Button()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.cmdDel = New System.Windows.Forms.Button()
        Me.cmd00 = New System.Windows.Forms.Button()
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
        Me.txtInput = New System.Windows.Forms.TextBox()
        Me.txtInvHead = New System.Windows.Forms.TextBox()
        Me.txtUserID = New System.Windows.Forms.TextBox()
        Me.txtOpDate = New System.Windows.Forms.TextBox()
        Me.lblInvNo = New System.Windows.Forms.Label()
        Me.lblInvHead = New System.Windows.Forms.Label()
        Me.lbl01 = New System.Windows.Forms.Label()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnlBottom.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.vsPag.SuspendLayout()
        Me.pnl1.SuspendLayout()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlBottom
        '
        Me.pnlBottom.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.pnlBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBottom.Controls.Add(Me.lblMsg)
        Me.pnlBottom.Controls.Add(Me.lblMode)
        Me.pnlBottom.Controls.Add(Me.cmdExit)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 464)
        Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(408, 41)
        Me.pnlBottom.TabIndex = 1
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMsg.Location = New System.Drawing.Point(85, 2)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(213, 35)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMode
        '
        Me.lblMode.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblMode.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMode.Location = New System.Drawing.Point(4, 8)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(72, 26)
        Me.lblMode.TabIndex = 11
        Me.lblMode.Text = "lblMode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(322, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(76, 35)
        Me.cmdExit.TabIndex = 10
        Me.cmdExit.Text = "離開"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlMain.Controls.Add(Me.vsPag)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(408, 505)
        Me.pnlMain.TabIndex = 3
        '
        'vsPag
        '
        Me.vsPag.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.vsPag.Controls.Add(Me.pnl1)
        Me.vsPag.Controls.Add(Me.txtInput)
        Me.vsPag.Controls.Add(Me.txtInvHead)
        Me.vsPag.Controls.Add(Me.txtUserID)
        Me.vsPag.Controls.Add(Me.txtOpDate)
        Me.vsPag.Controls.Add(Me.lblInvNo)
        Me.vsPag.Controls.Add(Me.lblInvHead)
        Me.vsPag.Controls.Add(Me.lbl01)
        Me.vsPag.Location = New System.Drawing.Point(1, 1)
        Me.vsPag.Name = "vsPag"
        Me.vsPag.Size = New System.Drawing.Size(407, 463)
        Me.vsPag.TabIndex = 4
        '
        'pnl1
        '
        Me.pnl1.BackColor = System.Drawing.Color.Gainsboro
        Me.pnl1.Controls.Add(Me.cmdEnter)
        Me.pnl1.Controls.Add(Me.cmdDot)
        Me.pnl1.Controls.Add(Me.cmdBack)
        Me.pnl1.Controls.Add(Me.cmdDel)
        Me.pnl1.Controls.Add(Me.cmd00)
        Me.pnl1.Controls.Add(Me.cmdNum0)
        Me.pnl1.Controls.Add(Me.cmdNum3)
        Me.pnl1.Controls.Add(Me.cmdNum2)
        Me.pnl1.Controls.Add(Me.cmdNum1)
        Me.pnl1.Controls.Add(Me.cmdNum6)
        Me.pnl1.Controls.Add(Me.cmdNum5)
        Me.pnl1.Controls.Add(Me.cmdNum4)
        Me.pnl1.Controls.Add(Me.cmdNum9)
        Me.pnl1.Controls.Add(Me.cmdNum8)
        Me.pnl1.Controls.Add(Me.cmdNum7)
        Me.pnl1.Location = New System.Drawing.Point(26, 128)
        Me.pnl1.Name = "pnl1"
        Me.pnl1.Size = New System.Drawing.Size(350, 322)
        Me.pnl1.TabIndex = 11
        '
        'cmdEnter
        '
        Me.cmdEnter.BackColor = System.Drawing.Color.White
        Me.cmdEnter.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdEnter.Location = New System.Drawing.Point(267, 160)
        Me.cmdEnter.Name = "cmdEnter"
        Me.cmdEnter.Size = New System.Drawing.Size(72, 138)
        Me.cmdEnter.TabIndex = 30
        Me.cmdEnter.TabStop = False
        Me.cmdEnter.Text = "確認"
        Me.cmdEnter.UseVisualStyleBackColor = False
        '
        'cmdDot
        '
        Me.cmdDot.BackColor = System.Drawing.Color.White
        Me.cmdDot.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdDot.Location = New System.Drawing.Point(182, 232)
        Me.cmdDot.Name = "cmdDot"
        Me.cmdDot.Size = New System.Drawing.Size(72, 66)
        Me.cmdDot.TabIndex = 29
        Me.cmdDot.TabStop = False
        Me.cmdDot.Text = "."
        Me.cmdDot.UseVisualStyleBackColor = False
        Me.cmdDot.Visible = False
        '
        'cmdBack
        '
        Me.cmdBack.BackColor = System.Drawing.Color.White
        Me.cmdBack.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdBack.Location = New System.Drawing.Point(267, 17)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(72, 66)
        Me.cmdBack.TabIndex = 28
        Me.cmdBack.TabStop = False
        Me.cmdBack.Text = "←"
        Me.cmdBack.UseVisualStyleBackColor = False
        '
        'cmdDel
        '
        Me.cmdDel.BackColor = System.Drawing.Color.White
        Me.cmdDel.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdDel.Location = New System.Drawing.Point(267, 88)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(72, 66)
        Me.cmdDel.TabIndex = 31
        Me.cmdDel.Text = "清除"
        Me.cmdDel.UseVisualStyleBackColor = False
        '
        'cmd00
        '
        Me.cmd00.BackColor = System.Drawing.Color.White
        Me.cmd00.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmd00.Location = New System.Drawing.Point(97, 232)
        Me.cmd00.Name = "cmd00"
        Me.cmd00.Size = New System.Drawing.Size(72, 66)
        Me.cmd00.TabIndex = 17
        Me.cmd00.TabStop = False
        Me.cmd00.Text = "00"
        Me.cmd00.UseVisualStyleBackColor = False
        '
        'cmdNum0
        '
        Me.cmdNum0.BackColor = System.Drawing.Color.White
        Me.cmdNum0.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum0.Location = New System.Drawing.Point(13, 232)
        Me.cmdNum0.Name = "cmdNum0"
        Me.cmdNum0.Size = New System.Drawing.Size(72, 66)
        Me.cmdNum0.TabIndex = 18
        Me.cmdNum0.TabStop = False
        Me.cmdNum0.Text = "0"
        Me.cmdNum0.UseVisualStyleBackColor = False
        '
        'cmdNum3
        '
        Me.cmdNum3.BackColor = System.Drawing.Color.White
        Me.cmdNum3.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum3.Location = New System.Drawing.Point(182, 160)
        Me.cmdNum3.Name = "cmdNum3"
        Me.cmdNum3.Size = New System.Drawing.Size(72, 66)
        Me.cmdNum3.TabIndex = 21
        Me.cmdNum3.TabStop = False
        Me.cmdNum3.Text = "3"
        Me.cmdNum3.UseVisualStyleBackColor = False
        '
        'cmdNum2
        '
        Me.cmdNum2.BackColor = System.Drawing.Color.White
        Me.cmdNum2.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum2.Location = New System.Drawing.Point(97, 160)
        Me.cmdNum2.Name = "cmdNum2"
        Me.cmdNum2.Size = New System.Drawing.Size(72, 66)
        Me.cmdNum2.TabIndex = 20
        Me.cmdNum2.TabStop = False
        Me.cmdNum2.Text = "2"
        Me.cmdNum2.UseVisualStyleBackColor = False
        '
        'cmdNum1
        '
        Me.cmdNum1.BackColor = System.Drawing.Color.White
        Me.cmdNum1.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum1.Location = New System.Drawing.Point(13, 160)
        Me.cmdNum1.Name = "cmdNum1"
        Me.cmdNum1.Size = New System.Drawing.Size(72, 66)
        Me.cmdNum1.TabIndex = 19
        Me.cmdNum1.TabStop = False
        Me.cmdNum1.Text = "1"
        Me.cmdNum1.UseVisualStyleBackColor = False
        '
        'cmdNum6
        '
        Me.cmdNum6.BackColor = System.Drawing.Color.White
        Me.cmdNum6.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum6.Location = New System.Drawing.Point(182, 88)
        Me.cmdNum6.Name = "cmdNum6"
        Me.cmdNum6.Size = New System.Drawing.Size(72, 66)
        Me.cmdNum6.TabIndex = 24
        Me.cmdNum6.TabStop = False
        Me.cmdNum6.Text = "6"
        Me.cmdNum6.UseVisualStyleBackColor = False
        '
        'cmdNum5
        '
        Me.cmdNum5.BackColor = System.Drawing.Color.White
        Me.cmdNum5.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum5.Location = New System.Drawing.Point(97, 88)
        Me.cmdNum5.Name = "cmdNum5"
        Me.cmdNum5.Size = New System.Drawing.Size(72, 66)
        Me.cmdNum5.TabIndex = 23
        Me.cmdNum5.TabStop = False
        Me.cmdNum5.Text = "5"
        Me.cmdNum5.UseVisualStyleBackColor = False
        '
        'cmdNum4
        '
        Me.cmdNum4.BackColor = System.Drawing.Color.White
        Me.cmdNum4.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum4.Location = New System.Drawing.Point(13, 88)
        Me.cmdNum4.Name = "cmdNum4"
        Me.cmdNum4.Size = New System.Drawing.Size(72, 66)
        Me.cmdNum4.TabIndex = 22
        Me.cmdNum4.TabStop = False
        Me.cmdNum4.Text = "4"
        Me.cmdNum4.UseVisualStyleBackColor = False
        '
        'cmdNum9
        '
        Me.cmdNum9.BackColor = System.Drawing.Color.White
        Me.cmdNum9.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum9.Location = New System.Drawing.Point(182, 17)
        Me.cmdNum9.Name = "cmdNum9"
        Me.cmdNum9.Size = New System.Drawing.Size(72, 66)
        Me.cmdNum9.TabIndex = 27
        Me.cmdNum9.TabStop = False
        Me.cmdNum9.Text = "9"
        Me.cmdNum9.UseVisualStyleBackColor = False
        '
        'cmdNum8
        '
        Me.cmdNum8.BackColor = System.Drawing.Color.White
        Me.cmdNum8.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum8.Location = New System.Drawing.Point(97, 17)
        Me.cmdNum8.Name = "cmdNum8"
        Me.cmdNum8.Size = New System.Drawing.Size(72, 66)
        Me.cmdNum8.TabIndex = 26
        Me.cmdNum8.TabStop = False
        Me.cmdNum8.Text = "8"
        Me.cmdNum8.UseVisualStyleBackColor = False
        '
        'cmdNum7
        '
        Me.cmdNum7.BackColor = System.Drawing.Color.White
        Me.cmdNum7.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum7.Location = New System.Drawing.Point(12, 17)
        Me.cmdNum7.Name = "cmdNum7"
        Me.cmdNum7.Size = New System.Drawing.Size(72, 66)
        Me.cmdNum7.TabIndex = 25
        Me.cmdNum7.TabStop = False
        Me.cmdNum7.Text = "7"
        Me.cmdNum7.UseVisualStyleBackColor = False
        '
        'txtInput
        '
        Me.txtInput.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtInput.Font = New System.Drawing.Font("Times New Roman", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInput.Location = New System.Drawing.Point(166, 89)
        Me.txtInput.Name = "txtInput"
        Me.txtInput.Size = New System.Drawing.Size(132, 35)
        Me.txtInput.TabIndex = 10
        Me.txtInput.Text = "12345678"
        Me.txtInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtInvHead
        '
        Me.txtInvHead.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtInvHead.Font = New System.Drawing.Font("Times New Roman", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInvHead.Location = New System.Drawing.Point(166, 53)
        Me.txtInvHead.Name = "txtInvHead"
        Me.txtInvHead.Size = New System.Drawing.Size(52, 32)
        Me.txtInvHead.TabIndex = 9
        Me.txtInvHead.Text = "AB"
        Me.txtInvHead.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtUserID
        '
        Me.txtUserID.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtUserID.Font = New System.Drawing.Font("新細明體", 14.25!)
        Me.txtUserID.Location = New System.Drawing.Point(266, 15)
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(110, 30)
        Me.txtUserID.TabIndex = 8
        '
        'txtOpDate
        '
        Me.txtOpDate.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtOpDate.Font = New System.Drawing.Font("新細明體", 14.25!)
        Me.txtOpDate.Location = New System.Drawing.Point(127, 15)
        Me.txtOpDate.Name = "txtOpDate"
        Me.txtOpDate.Size = New System.Drawing.Size(137, 30)
        Me.txtOpDate.TabIndex = 7
        '
        'lblInvNo
        '
        Me.lblInvNo.BackColor = System.Drawing.Color.Aquamarine
        Me.lblInvNo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblInvNo.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Bold)
        Me.lblInvNo.Location = New System.Drawing.Point(68, 89)
        Me.lblInvNo.Name = "lblInvNo"
        Me.lblInvNo.Size = New System.Drawing.Size(93, 35)
        Me.lblInvNo.TabIndex = 6
        Me.lblInvNo.Text = "發票號碼"
        Me.lblInvNo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInvHead
        '
        Me.lblInvHead.BackColor = System.Drawing.Color.Aquamarine
        Me.lblInvHead.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblInvHead.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Bold)
        Me.lblInvHead.Location = New System.Drawing.Point(68, 56)
        Me.lblInvHead.Name = "lblInvHead"
        Me.lblInvHead.Size = New System.Drawing.Size(93, 25)
        Me.lblInvHead.TabIndex = 5
        Me.lblInvHead.Text = "發票字軌"
        '
        'lbl01
        '
        Me.lbl01.BackColor = System.Drawing.SystemColors.Info
        Me.lbl01.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl01.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Bold)
        Me.lbl01.Location = New System.Drawing.Point(22, 17)
        Me.lbl01.Name = "lbl01"
        Me.lbl01.Size = New System.Drawing.Size(101, 26)
        Me.lbl01.TabIndex = 4
        Me.lbl01.Text = "營業日期:"
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.Enabled = False
        Me.C1SizerLight1.ResizeFonts = False
        Me.C1SizerLight1.SetAutoResize(Me, False)
        '
        'Timer1
        '
        '
        'fmInvCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(408, 505)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlMain)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.Name = "fmInvCheck"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.vsPag.ResumeLayout(False)
        Me.vsPag.PerformLayout()
        Me.pnl1.ResumeLayout(False)
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

    Friend WithEvents vsPag As System.Windows.Forms.Panel
    Friend WithEvents pnl1 As System.Windows.Forms.Panel
    Friend WithEvents txtInput As System.Windows.Forms.TextBox
    Friend WithEvents txtInvHead As System.Windows.Forms.TextBox
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtOpDate As System.Windows.Forms.TextBox
    Friend WithEvents lblInvNo As System.Windows.Forms.Label
    Friend WithEvents lblInvHead As System.Windows.Forms.Label
    Friend WithEvents lbl01 As System.Windows.Forms.Label
    Friend WithEvents cmdEnter As System.Windows.Forms.Button
    Friend WithEvents cmdDot As System.Windows.Forms.Button
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents cmd00 As System.Windows.Forms.Button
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
End Class
