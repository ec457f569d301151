<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmANumKey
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
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.lblInput = New System.Windows.Forms.Label()
        Me.pnlKey = New System.Windows.Forms.Panel()
        Me.cmdKey7 = New System.Windows.Forms.Button()
        Me.cmdKey6 = New System.Windows.Forms.Button()
        Me.cmdKey4 = New System.Windows.Forms.Button()
        Me.cmdKeyX = New System.Windows.Forms.Button()
        Me.cmdKey3 = New System.Windows.Forms.Button()
        Me.cmdKeyB = New System.Windows.Forms.Button()
        Me.cmdKeyV = New System.Windows.Forms.Button()
        Me.cmdKeyC = New System.Windows.Forms.Button()
        Me.cmdKey2 = New System.Windows.Forms.Button()
        Me.cmdKey1 = New System.Windows.Forms.Button()
        Me.cmdKeyM = New System.Windows.Forms.Button()
        Me.cmdKeyN = New System.Windows.Forms.Button()
        Me.cmdKeyZ = New System.Windows.Forms.Button()
        Me.cmdKeyS = New System.Windows.Forms.Button()
        Me.cmdKeyG = New System.Windows.Forms.Button()
        Me.cmdKeyF = New System.Windows.Forms.Button()
        Me.cmdKeyD = New System.Windows.Forms.Button()
        Me.cmdKeyK = New System.Windows.Forms.Button()
        Me.cmdKeyJ = New System.Windows.Forms.Button()
        Me.cmdKeyH = New System.Windows.Forms.Button()
        Me.cmdKeyL = New System.Windows.Forms.Button()
        Me.cmdKeyQ = New System.Windows.Forms.Button()
        Me.cmdKeyR = New System.Windows.Forms.Button()
        Me.cmdKeyE = New System.Windows.Forms.Button()
        Me.cmdKeyW = New System.Windows.Forms.Button()
        Me.cmdKeyU = New System.Windows.Forms.Button()
        Me.cmdKeyY = New System.Windows.Forms.Button()
        Me.cmdKeyT = New System.Windows.Forms.Button()
        Me.cmdKeyP = New System.Windows.Forms.Button()
        Me.cmdKeyO = New System.Windows.Forms.Button()
        Me.cmdKeyI = New System.Windows.Forms.Button()
        Me.cmdKeyA = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmdKey5 = New System.Windows.Forms.Button()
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
        Me.txtKey = New System.Windows.Forms.TextBox()
        Me.pnlMain.SuspendLayout()
        Me.pnlKey.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMsg.Location = New System.Drawing.Point(2, 319)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(717, 49)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pnlMain.Controls.Add(Me.lblInput)
        Me.pnlMain.Controls.Add(Me.lblMsg)
        Me.pnlMain.Controls.Add(Me.pnlKey)
        Me.pnlMain.Controls.Add(Me.txtKey)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(720, 372)
        Me.pnlMain.TabIndex = 3
        '
        'lblInput
        '
        Me.lblInput.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblInput.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblInput.Location = New System.Drawing.Point(8, 27)
        Me.lblInput.Name = "lblInput"
        Me.lblInput.Size = New System.Drawing.Size(86, 32)
        Me.lblInput.TabIndex = 14
        Me.lblInput.Text = "請輸入"
        Me.lblInput.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlKey
        '
        Me.pnlKey.BackColor = System.Drawing.Color.Silver
        Me.pnlKey.Controls.Add(Me.cmdKey7)
        Me.pnlKey.Controls.Add(Me.cmdKey6)
        Me.pnlKey.Controls.Add(Me.cmdKey4)
        Me.pnlKey.Controls.Add(Me.cmdKeyX)
        Me.pnlKey.Controls.Add(Me.cmdKey3)
        Me.pnlKey.Controls.Add(Me.cmdKeyB)
        Me.pnlKey.Controls.Add(Me.cmdKeyV)
        Me.pnlKey.Controls.Add(Me.cmdKeyC)
        Me.pnlKey.Controls.Add(Me.cmdKey2)
        Me.pnlKey.Controls.Add(Me.cmdKey1)
        Me.pnlKey.Controls.Add(Me.cmdKeyM)
        Me.pnlKey.Controls.Add(Me.cmdKeyN)
        Me.pnlKey.Controls.Add(Me.cmdKeyZ)
        Me.pnlKey.Controls.Add(Me.cmdKeyS)
        Me.pnlKey.Controls.Add(Me.cmdKeyG)
        Me.pnlKey.Controls.Add(Me.cmdKeyF)
        Me.pnlKey.Controls.Add(Me.cmdKeyD)
        Me.pnlKey.Controls.Add(Me.cmdKeyK)
        Me.pnlKey.Controls.Add(Me.cmdKeyJ)
        Me.pnlKey.Controls.Add(Me.cmdKeyH)
        Me.pnlKey.Controls.Add(Me.cmdKeyL)
        Me.pnlKey.Controls.Add(Me.cmdKeyQ)
        Me.pnlKey.Controls.Add(Me.cmdKeyR)
        Me.pnlKey.Controls.Add(Me.cmdKeyE)
        Me.pnlKey.Controls.Add(Me.cmdKeyW)
        Me.pnlKey.Controls.Add(Me.cmdKeyU)
        Me.pnlKey.Controls.Add(Me.cmdKeyY)
        Me.pnlKey.Controls.Add(Me.cmdKeyT)
        Me.pnlKey.Controls.Add(Me.cmdKeyP)
        Me.pnlKey.Controls.Add(Me.cmdKeyO)
        Me.pnlKey.Controls.Add(Me.cmdKeyI)
        Me.pnlKey.Controls.Add(Me.cmdKeyA)
        Me.pnlKey.Controls.Add(Me.cmdOK)
        Me.pnlKey.Controls.Add(Me.cmdExit)
        Me.pnlKey.Controls.Add(Me.cmdBack)
        Me.pnlKey.Controls.Add(Me.cmdClear)
        Me.pnlKey.Controls.Add(Me.cmdKey5)
        Me.pnlKey.Controls.Add(Me.cmdNum0)
        Me.pnlKey.Controls.Add(Me.cmdNum3)
        Me.pnlKey.Controls.Add(Me.cmdNum2)
        Me.pnlKey.Controls.Add(Me.cmdNum1)
        Me.pnlKey.Controls.Add(Me.cmdNum6)
        Me.pnlKey.Controls.Add(Me.cmdNum5)
        Me.pnlKey.Controls.Add(Me.cmdNum4)
        Me.pnlKey.Controls.Add(Me.cmdNum9)
        Me.pnlKey.Controls.Add(Me.cmdNum8)
        Me.pnlKey.Controls.Add(Me.cmdNum7)
        Me.pnlKey.Location = New System.Drawing.Point(3, 83)
        Me.pnlKey.Name = "pnlKey"
        Me.pnlKey.Size = New System.Drawing.Size(718, 232)
        Me.pnlKey.TabIndex = 13
        '
        'cmdKey7
        '
        Me.cmdKey7.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKey7.Location = New System.Drawing.Point(591, 116)
        Me.cmdKey7.Name = "cmdKey7"
        Me.cmdKey7.Size = New System.Drawing.Size(60, 57)
        Me.cmdKey7.TabIndex = 47
        Me.cmdKey7.TabStop = False
        Me.cmdKey7.Text = "+"
        Me.cmdKey7.UseVisualStyleBackColor = True
        '
        'cmdKey6
        '
        Me.cmdKey6.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKey6.Location = New System.Drawing.Point(532, 116)
        Me.cmdKey6.Name = "cmdKey6"
        Me.cmdKey6.Size = New System.Drawing.Size(60, 57)
        Me.cmdKey6.TabIndex = 46
        Me.cmdKey6.TabStop = False
        Me.cmdKey6.Text = "_"
        Me.cmdKey6.UseVisualStyleBackColor = True
        '
        'cmdKey4
        '
        Me.cmdKey4.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKey4.Location = New System.Drawing.Point(591, 2)
        Me.cmdKey4.Name = "cmdKey4"
        Me.cmdKey4.Size = New System.Drawing.Size(60, 57)
        Me.cmdKey4.TabIndex = 45
        Me.cmdKey4.TabStop = False
        Me.cmdKey4.Text = "-"
        Me.cmdKey4.UseVisualStyleBackColor = True
        '
        'cmdKeyX
        '
        Me.cmdKeyX.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyX.Location = New System.Drawing.Point(60, 173)
        Me.cmdKeyX.Name = "cmdKeyX"
        Me.cmdKeyX.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyX.TabIndex = 37
        Me.cmdKeyX.TabStop = False
        Me.cmdKeyX.Text = "X"
        Me.cmdKeyX.UseVisualStyleBackColor = True
        '
        'cmdKey3
        '
        Me.cmdKey3.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKey3.Location = New System.Drawing.Point(473, 173)
        Me.cmdKey3.Name = "cmdKey3"
        Me.cmdKey3.Size = New System.Drawing.Size(60, 57)
        Me.cmdKey3.TabIndex = 44
        Me.cmdKey3.TabStop = False
        Me.cmdKey3.Text = "."
        Me.cmdKey3.UseVisualStyleBackColor = True
        '
        'cmdKeyB
        '
        Me.cmdKeyB.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyB.Location = New System.Drawing.Point(237, 173)
        Me.cmdKeyB.Name = "cmdKeyB"
        Me.cmdKeyB.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyB.TabIndex = 40
        Me.cmdKeyB.TabStop = False
        Me.cmdKeyB.Text = "B"
        Me.cmdKeyB.UseVisualStyleBackColor = True
        '
        'cmdKeyV
        '
        Me.cmdKeyV.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyV.Location = New System.Drawing.Point(178, 173)
        Me.cmdKeyV.Name = "cmdKeyV"
        Me.cmdKeyV.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyV.TabIndex = 39
        Me.cmdKeyV.TabStop = False
        Me.cmdKeyV.Text = "V"
        Me.cmdKeyV.UseVisualStyleBackColor = True
        '
        'cmdKeyC
        '
        Me.cmdKeyC.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyC.Location = New System.Drawing.Point(119, 173)
        Me.cmdKeyC.Name = "cmdKeyC"
        Me.cmdKeyC.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyC.TabIndex = 38
        Me.cmdKeyC.TabStop = False
        Me.cmdKeyC.Text = "C"
        Me.cmdKeyC.UseVisualStyleBackColor = True
        '
        'cmdKey2
        '
        Me.cmdKey2.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKey2.Location = New System.Drawing.Point(532, 173)
        Me.cmdKey2.Name = "cmdKey2"
        Me.cmdKey2.Size = New System.Drawing.Size(60, 57)
        Me.cmdKey2.TabIndex = 43
        Me.cmdKey2.TabStop = False
        Me.cmdKey2.Text = "/"
        Me.cmdKey2.UseVisualStyleBackColor = True
        '
        'cmdKey1
        '
        Me.cmdKey1.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKey1.Location = New System.Drawing.Point(591, 59)
        Me.cmdKey1.Name = "cmdKey1"
        Me.cmdKey1.Size = New System.Drawing.Size(60, 57)
        Me.cmdKey1.TabIndex = 42
        Me.cmdKey1.TabStop = False
        Me.cmdKey1.Text = "%"
        Me.cmdKey1.UseVisualStyleBackColor = True
        '
        'cmdKeyM
        '
        Me.cmdKeyM.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyM.Location = New System.Drawing.Point(355, 173)
        Me.cmdKeyM.Name = "cmdKeyM"
        Me.cmdKeyM.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyM.TabIndex = 42
        Me.cmdKeyM.TabStop = False
        Me.cmdKeyM.Text = "M"
        Me.cmdKeyM.UseVisualStyleBackColor = True
        '
        'cmdKeyN
        '
        Me.cmdKeyN.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyN.Location = New System.Drawing.Point(296, 173)
        Me.cmdKeyN.Name = "cmdKeyN"
        Me.cmdKeyN.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyN.TabIndex = 41
        Me.cmdKeyN.TabStop = False
        Me.cmdKeyN.Text = "N"
        Me.cmdKeyN.UseVisualStyleBackColor = True
        '
        'cmdKeyZ
        '
        Me.cmdKeyZ.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyZ.Location = New System.Drawing.Point(1, 173)
        Me.cmdKeyZ.Name = "cmdKeyZ"
        Me.cmdKeyZ.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyZ.TabIndex = 36
        Me.cmdKeyZ.TabStop = False
        Me.cmdKeyZ.Text = "Z"
        Me.cmdKeyZ.UseVisualStyleBackColor = True
        '
        'cmdKeyS
        '
        Me.cmdKeyS.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyS.Location = New System.Drawing.Point(60, 116)
        Me.cmdKeyS.Name = "cmdKeyS"
        Me.cmdKeyS.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyS.TabIndex = 28
        Me.cmdKeyS.TabStop = False
        Me.cmdKeyS.Text = "S"
        Me.cmdKeyS.UseVisualStyleBackColor = True
        '
        'cmdKeyG
        '
        Me.cmdKeyG.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyG.Location = New System.Drawing.Point(237, 116)
        Me.cmdKeyG.Name = "cmdKeyG"
        Me.cmdKeyG.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyG.TabIndex = 31
        Me.cmdKeyG.TabStop = False
        Me.cmdKeyG.Text = "G"
        Me.cmdKeyG.UseVisualStyleBackColor = True
        '
        'cmdKeyF
        '
        Me.cmdKeyF.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyF.Location = New System.Drawing.Point(178, 116)
        Me.cmdKeyF.Name = "cmdKeyF"
        Me.cmdKeyF.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyF.TabIndex = 30
        Me.cmdKeyF.TabStop = False
        Me.cmdKeyF.Text = "F"
        Me.cmdKeyF.UseVisualStyleBackColor = True
        '
        'cmdKeyD
        '
        Me.cmdKeyD.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyD.Location = New System.Drawing.Point(119, 116)
        Me.cmdKeyD.Name = "cmdKeyD"
        Me.cmdKeyD.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyD.TabIndex = 29
        Me.cmdKeyD.TabStop = False
        Me.cmdKeyD.Text = "D"
        Me.cmdKeyD.UseVisualStyleBackColor = True
        '
        'cmdKeyK
        '
        Me.cmdKeyK.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyK.Location = New System.Drawing.Point(414, 116)
        Me.cmdKeyK.Name = "cmdKeyK"
        Me.cmdKeyK.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyK.TabIndex = 34
        Me.cmdKeyK.TabStop = False
        Me.cmdKeyK.Text = "K"
        Me.cmdKeyK.UseVisualStyleBackColor = True
        '
        'cmdKeyJ
        '
        Me.cmdKeyJ.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyJ.Location = New System.Drawing.Point(355, 116)
        Me.cmdKeyJ.Name = "cmdKeyJ"
        Me.cmdKeyJ.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyJ.TabIndex = 33
        Me.cmdKeyJ.TabStop = False
        Me.cmdKeyJ.Text = "J"
        Me.cmdKeyJ.UseVisualStyleBackColor = True
        '
        'cmdKeyH
        '
        Me.cmdKeyH.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyH.Location = New System.Drawing.Point(296, 116)
        Me.cmdKeyH.Name = "cmdKeyH"
        Me.cmdKeyH.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyH.TabIndex = 32
        Me.cmdKeyH.TabStop = False
        Me.cmdKeyH.Text = "H"
        Me.cmdKeyH.UseVisualStyleBackColor = True
        '
        'cmdKeyL
        '
        Me.cmdKeyL.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyL.Location = New System.Drawing.Point(473, 116)
        Me.cmdKeyL.Name = "cmdKeyL"
        Me.cmdKeyL.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyL.TabIndex = 35
        Me.cmdKeyL.TabStop = False
        Me.cmdKeyL.Text = "L"
        Me.cmdKeyL.UseVisualStyleBackColor = True
        '
        'cmdKeyQ
        '
        Me.cmdKeyQ.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyQ.Location = New System.Drawing.Point(1, 59)
        Me.cmdKeyQ.Name = "cmdKeyQ"
        Me.cmdKeyQ.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyQ.TabIndex = 18
        Me.cmdKeyQ.TabStop = False
        Me.cmdKeyQ.Text = "Q"
        Me.cmdKeyQ.UseVisualStyleBackColor = True
        '
        'cmdKeyR
        '
        Me.cmdKeyR.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyR.Location = New System.Drawing.Point(178, 59)
        Me.cmdKeyR.Name = "cmdKeyR"
        Me.cmdKeyR.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyR.TabIndex = 21
        Me.cmdKeyR.TabStop = False
        Me.cmdKeyR.Text = "R"
        Me.cmdKeyR.UseVisualStyleBackColor = True
        '
        'cmdKeyE
        '
        Me.cmdKeyE.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyE.Location = New System.Drawing.Point(119, 59)
        Me.cmdKeyE.Name = "cmdKeyE"
        Me.cmdKeyE.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyE.TabIndex = 20
        Me.cmdKeyE.TabStop = False
        Me.cmdKeyE.Text = "E"
        Me.cmdKeyE.UseVisualStyleBackColor = True
        '
        'cmdKeyW
        '
        Me.cmdKeyW.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyW.Location = New System.Drawing.Point(60, 59)
        Me.cmdKeyW.Name = "cmdKeyW"
        Me.cmdKeyW.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyW.TabIndex = 19
        Me.cmdKeyW.TabStop = False
        Me.cmdKeyW.Text = "W"
        Me.cmdKeyW.UseVisualStyleBackColor = True
        '
        'cmdKeyU
        '
        Me.cmdKeyU.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyU.Location = New System.Drawing.Point(355, 59)
        Me.cmdKeyU.Name = "cmdKeyU"
        Me.cmdKeyU.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyU.TabIndex = 24
        Me.cmdKeyU.TabStop = False
        Me.cmdKeyU.Text = "U"
        Me.cmdKeyU.UseVisualStyleBackColor = True
        '
        'cmdKeyY
        '
        Me.cmdKeyY.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyY.Location = New System.Drawing.Point(296, 59)
        Me.cmdKeyY.Name = "cmdKeyY"
        Me.cmdKeyY.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyY.TabIndex = 23
        Me.cmdKeyY.TabStop = False
        Me.cmdKeyY.Text = "Y"
        Me.cmdKeyY.UseVisualStyleBackColor = True
        '
        'cmdKeyT
        '
        Me.cmdKeyT.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyT.Location = New System.Drawing.Point(237, 59)
        Me.cmdKeyT.Name = "cmdKeyT"
        Me.cmdKeyT.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyT.TabIndex = 22
        Me.cmdKeyT.TabStop = False
        Me.cmdKeyT.Text = "T"
        Me.cmdKeyT.UseVisualStyleBackColor = True
        '
        'cmdKeyP
        '
        Me.cmdKeyP.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyP.Location = New System.Drawing.Point(532, 59)
        Me.cmdKeyP.Name = "cmdKeyP"
        Me.cmdKeyP.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyP.TabIndex = 27
        Me.cmdKeyP.TabStop = False
        Me.cmdKeyP.Text = "P"
        Me.cmdKeyP.UseVisualStyleBackColor = True
        '
        'cmdKeyO
        '
        Me.cmdKeyO.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyO.Location = New System.Drawing.Point(473, 59)
        Me.cmdKeyO.Name = "cmdKeyO"
        Me.cmdKeyO.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyO.TabIndex = 26
        Me.cmdKeyO.TabStop = False
        Me.cmdKeyO.Text = "O"
        Me.cmdKeyO.UseVisualStyleBackColor = True
        '
        'cmdKeyI
        '
        Me.cmdKeyI.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyI.Location = New System.Drawing.Point(414, 59)
        Me.cmdKeyI.Name = "cmdKeyI"
        Me.cmdKeyI.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyI.TabIndex = 25
        Me.cmdKeyI.TabStop = False
        Me.cmdKeyI.Text = "I"
        Me.cmdKeyI.UseVisualStyleBackColor = True
        '
        'cmdKeyA
        '
        Me.cmdKeyA.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKeyA.Location = New System.Drawing.Point(1, 116)
        Me.cmdKeyA.Name = "cmdKeyA"
        Me.cmdKeyA.Size = New System.Drawing.Size(60, 57)
        Me.cmdKeyA.TabIndex = 17
        Me.cmdKeyA.TabStop = False
        Me.cmdKeyA.Text = "A"
        Me.cmdKeyA.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(651, 59)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(65, 113)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.TabStop = False
        Me.cmdOK.Text = "確認"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdExit.Location = New System.Drawing.Point(650, 173)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(66, 57)
        Me.cmdExit.TabIndex = 14
        Me.cmdExit.TabStop = False
        Me.cmdExit.Text = "離開"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdBack
        '
        Me.cmdBack.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdBack.Location = New System.Drawing.Point(650, 2)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(65, 57)
        Me.cmdBack.TabIndex = 13
        Me.cmdBack.TabStop = False
        Me.cmdBack.Text = "←"
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'cmdClear
        '
        Me.cmdClear.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdClear.Location = New System.Drawing.Point(591, 172)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(60, 57)
        Me.cmdClear.TabIndex = 16
        Me.cmdClear.TabStop = False
        Me.cmdClear.Text = "清除"
        Me.cmdClear.UseVisualStyleBackColor = True
        '
        'cmdKey5
        '
        Me.cmdKey5.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKey5.Location = New System.Drawing.Point(414, 173)
        Me.cmdKey5.Name = "cmdKey5"
        Me.cmdKey5.Size = New System.Drawing.Size(60, 57)
        Me.cmdKey5.TabIndex = 2
        Me.cmdKey5.TabStop = False
        Me.cmdKey5.Text = ":"
        Me.cmdKey5.UseVisualStyleBackColor = True
        '
        'cmdNum0
        '
        Me.cmdNum0.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum0.Location = New System.Drawing.Point(532, 2)
        Me.cmdNum0.Name = "cmdNum0"
        Me.cmdNum0.Size = New System.Drawing.Size(60, 57)
        Me.cmdNum0.TabIndex = 3
        Me.cmdNum0.TabStop = False
        Me.cmdNum0.Text = "0"
        Me.cmdNum0.UseVisualStyleBackColor = True
        '
        'cmdNum3
        '
        Me.cmdNum3.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum3.Location = New System.Drawing.Point(119, 2)
        Me.cmdNum3.Name = "cmdNum3"
        Me.cmdNum3.Size = New System.Drawing.Size(60, 57)
        Me.cmdNum3.TabIndex = 6
        Me.cmdNum3.TabStop = False
        Me.cmdNum3.Text = "3"
        Me.cmdNum3.UseVisualStyleBackColor = True
        '
        'cmdNum2
        '
        Me.cmdNum2.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum2.Location = New System.Drawing.Point(60, 2)
        Me.cmdNum2.Name = "cmdNum2"
        Me.cmdNum2.Size = New System.Drawing.Size(60, 57)
        Me.cmdNum2.TabIndex = 5
        Me.cmdNum2.TabStop = False
        Me.cmdNum2.Text = "2"
        Me.cmdNum2.UseVisualStyleBackColor = True
        '
        'cmdNum1
        '
        Me.cmdNum1.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum1.Location = New System.Drawing.Point(1, 2)
        Me.cmdNum1.Name = "cmdNum1"
        Me.cmdNum1.Size = New System.Drawing.Size(60, 57)
        Me.cmdNum1.TabIndex = 4
        Me.cmdNum1.TabStop = False
        Me.cmdNum1.Text = "1"
        Me.cmdNum1.UseVisualStyleBackColor = True
        '
        'cmdNum6
        '
        Me.cmdNum6.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum6.Location = New System.Drawing.Point(296, 2)
        Me.cmdNum6.Name = "cmdNum6"
        Me.cmdNum6.Size = New System.Drawing.Size(60, 57)
        Me.cmdNum6.TabIndex = 9
        Me.cmdNum6.TabStop = False
        Me.cmdNum6.Text = "6"
        Me.cmdNum6.UseVisualStyleBackColor = True
        '
        'cmdNum5
        '
        Me.cmdNum5.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum5.Location = New System.Drawing.Point(237, 2)
        Me.cmdNum5.Name = "cmdNum5"
        Me.cmdNum5.Size = New System.Drawing.Size(60, 57)
        Me.cmdNum5.TabIndex = 8
        Me.cmdNum5.TabStop = False
        Me.cmdNum5.Text = "5"
        Me.cmdNum5.UseVisualStyleBackColor = True
        '
        'cmdNum4
        '
        Me.cmdNum4.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum4.Location = New System.Drawing.Point(178, 2)
        Me.cmdNum4.Name = "cmdNum4"
        Me.cmdNum4.Size = New System.Drawing.Size(60, 57)
        Me.cmdNum4.TabIndex = 7
        Me.cmdNum4.TabStop = False
        Me.cmdNum4.Text = "4"
        Me.cmdNum4.UseVisualStyleBackColor = True
        '
        'cmdNum9
        '
        Me.cmdNum9.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdNum9.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum9.Location = New System.Drawing.Point(473, 2)
        Me.cmdNum9.Name = "cmdNum9"
        Me.cmdNum9.Size = New System.Drawing.Size(60, 57)
        Me.cmdNum9.TabIndex = 12
        Me.cmdNum9.TabStop = False
        Me.cmdNum9.Text = "9"
        Me.cmdNum9.UseVisualStyleBackColor = False
        '
        'cmdNum8
        '
        Me.cmdNum8.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum8.Location = New System.Drawing.Point(414, 2)
        Me.cmdNum8.Name = "cmdNum8"
        Me.cmdNum8.Size = New System.Drawing.Size(60, 57)
        Me.cmdNum8.TabIndex = 11
        Me.cmdNum8.TabStop = False
        Me.cmdNum8.Text = "8"
        Me.cmdNum8.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.cmdNum8.UseVisualStyleBackColor = True
        '
        'cmdNum7
        '
        Me.cmdNum7.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNum7.Location = New System.Drawing.Point(355, 2)
        Me.cmdNum7.Name = "cmdNum7"
        Me.cmdNum7.Size = New System.Drawing.Size(60, 57)
        Me.cmdNum7.TabIndex = 10
        Me.cmdNum7.TabStop = False
        Me.cmdNum7.Text = "7"
        Me.cmdNum7.UseVisualStyleBackColor = True
        '
        'txtKey
        '
        Me.txtKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKey.Font = New System.Drawing.Font("新細明體", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.txtKey.Location = New System.Drawing.Point(106, 21)
        Me.txtKey.MaxLength = 1024
        Me.txtKey.Name = "txtKey"
        Me.txtKey.Size = New System.Drawing.Size(612, 46)
        Me.txtKey.TabIndex = 0
        Me.txtKey.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'frmANumKey
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(720, 372)
        Me.Controls.Add(Me.pnlMain)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.Name = "frmANumKey"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "fmANumKey"
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        Me.pnlKey.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    Friend WithEvents pnlKey As System.Windows.Forms.Panel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdKey5 As System.Windows.Forms.Button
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
    Friend WithEvents cmdKeyA As System.Windows.Forms.Button
    Friend WithEvents cmdKeyS As System.Windows.Forms.Button
    Friend WithEvents cmdKeyG As System.Windows.Forms.Button
    Friend WithEvents cmdKeyF As System.Windows.Forms.Button
    Friend WithEvents cmdKeyD As System.Windows.Forms.Button
    Friend WithEvents cmdKeyK As System.Windows.Forms.Button
    Friend WithEvents cmdKeyJ As System.Windows.Forms.Button
    Friend WithEvents cmdKeyH As System.Windows.Forms.Button
    Friend WithEvents cmdKeyL As System.Windows.Forms.Button
    Friend WithEvents cmdKeyQ As System.Windows.Forms.Button
    Friend WithEvents cmdKeyR As System.Windows.Forms.Button
    Friend WithEvents cmdKeyE As System.Windows.Forms.Button
    Friend WithEvents cmdKeyW As System.Windows.Forms.Button
    Friend WithEvents cmdKeyU As System.Windows.Forms.Button
    Friend WithEvents cmdKeyY As System.Windows.Forms.Button
    Friend WithEvents cmdKeyT As System.Windows.Forms.Button
    Friend WithEvents cmdKeyP As System.Windows.Forms.Button
    Friend WithEvents cmdKeyO As System.Windows.Forms.Button
    Friend WithEvents cmdKeyI As System.Windows.Forms.Button
    Friend WithEvents cmdKeyX As System.Windows.Forms.Button
    Friend WithEvents cmdKeyB As System.Windows.Forms.Button
    Friend WithEvents cmdKeyV As System.Windows.Forms.Button
    Friend WithEvents cmdKeyC As System.Windows.Forms.Button
    Friend WithEvents cmdKeyM As System.Windows.Forms.Button
    Friend WithEvents cmdKeyN As System.Windows.Forms.Button
    Friend WithEvents cmdKeyZ As System.Windows.Forms.Button
    Friend WithEvents cmdKey4 As System.Windows.Forms.Button
    Friend WithEvents cmdKey3 As System.Windows.Forms.Button
    Friend WithEvents cmdKey2 As System.Windows.Forms.Button
    Friend WithEvents cmdKey1 As System.Windows.Forms.Button
    Friend WithEvents lblInput As System.Windows.Forms.Label
    Friend WithEvents cmdKey6 As System.Windows.Forms.Button
    Friend WithEvents cmdKey7 As System.Windows.Forms.Button

End Class
