Partial Class fmMain
    Inherits System.Windows.Forms.Form

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fmMain))
        Me.pnlBottom = New System.Windows.Forms.Panel
        Me.lblMsg = New System.Windows.Forms.Label
        Me.lblMode = New System.Windows.Forms.Label
        Me.cmdExit = New System.Windows.Forms.Button
        Me.pnlTop = New System.Windows.Forms.Panel
        Me.cmdUpdateExe = New System.Windows.Forms.Button
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lblProgID = New System.Windows.Forms.Label
        Me.lblDate = New System.Windows.Forms.Label
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.TabPage = New C1.Win.C1Command.C1DockingTab
        Me.pag1 = New C1.Win.C1Command.C1DockingTabPage
        Me.cmdTaskMgr = New System.Windows.Forms.Button
        Me.cmdUploadCust = New System.Windows.Forms.Button
        Me.cmdAttachDB = New System.Windows.Forms.Button
        Me.cmdRepairDB = New System.Windows.Forms.Button
        Me.cmdCheckDB = New System.Windows.Forms.Button
        Me.cmdStartSQL = New System.Windows.Forms.Button
        Me.cmdStopSQL = New System.Windows.Forms.Button
        Me.cmdInitSQLData = New System.Windows.Forms.Button
        Me.cmdBackupSQLData = New System.Windows.Forms.Button
        Me.cmdDetachDB = New System.Windows.Forms.Button
        Me.cmdSQLmangr = New System.Windows.Forms.Button
        Me.cmdInternetTest = New System.Windows.Forms.Button
        Me.txtP0 = New System.Windows.Forms.TextBox
        Me.pag2 = New C1.Win.C1Command.C1DockingTabPage
        Me.cmdCopyEXE = New System.Windows.Forms.Button
        Me.cmdDiskMgmt = New System.Windows.Forms.Button
        Me.cmdInstallJRE = New System.Windows.Forms.Button
        Me.cmdRecoverWS = New System.Windows.Forms.Button
        Me.cmdViewPOStxt = New System.Windows.Forms.Button
        Me.cmdRestoreReg = New System.Windows.Forms.Button
        Me.cmdClearInvE = New System.Windows.Forms.Button
        Me.cmdRestoreInvE = New System.Windows.Forms.Button
        Me.cmdRestoreDB = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboUsbDiskD = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboUsbDiskC = New System.Windows.Forms.ComboBox
        Me.txtP1 = New System.Windows.Forms.TextBox
        Me.cmdRecoverPOS = New System.Windows.Forms.Button
        Me.pag3 = New C1.Win.C1Command.C1DockingTabPage
        Me.cmdFixInvE_FIBO = New System.Windows.Forms.Button
        Me.cmdFixOPdate = New System.Windows.Forms.Button
        Me.cmdFixInvE_RPSC = New System.Windows.Forms.Button
        Me.chkFixOnly = New System.Windows.Forms.CheckBox
        Me.cmdFix200804 = New System.Windows.Forms.Button
        Me.txtDateE = New System.Windows.Forms.TextBox
        Me.txtDateB = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.cmdUpdateAP7EXE = New System.Windows.Forms.Button
        Me.cmdUpdateBK35EXE = New System.Windows.Forms.Button
        Me.cmdUpdateOtherEXE = New System.Windows.Forms.Button
        Me.txtP2 = New System.Windows.Forms.TextBox
        Me.cmdUpdateSelectEXE = New System.Windows.Forms.Button
        Me.fgBK35EXE = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        Me.fgCheckInv = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        Me.pag4 = New C1.Win.C1Command.C1DockingTabPage
        Me.fgList = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnlBottom.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        CType(Me.TabPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage.SuspendLayout()
        Me.pag1.SuspendLayout()
        Me.pag2.SuspendLayout()
        Me.pag3.SuspendLayout()
        CType(Me.fgBK35EXE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgCheckInv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pag4.SuspendLayout()
        CType(Me.fgList, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.pnlBottom.Location = New System.Drawing.Point(0, 552)
        Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(830, 41)
        Me.pnlBottom.TabIndex = 1
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMsg.Location = New System.Drawing.Point(200, 3)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(400, 35)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMode
        '
        Me.lblMode.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblMode.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMode.Location = New System.Drawing.Point(9, 9)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(146, 26)
        Me.lblMode.TabIndex = 11
        Me.lblMode.Text = "lblMode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(694, 1)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(108, 35)
        Me.cmdExit.TabIndex = 10
        Me.cmdExit.Text = "離開"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.pnlTop.Controls.Add(Me.cmdUpdateExe)
        Me.pnlTop.Controls.Add(Me.lblTitle)
        Me.pnlTop.Controls.Add(Me.lblProgID)
        Me.pnlTop.Controls.Add(Me.lblDate)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(830, 40)
        Me.pnlTop.TabIndex = 2
        '
        'cmdUpdateExe
        '
        Me.cmdUpdateExe.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdUpdateExe.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdUpdateExe.Location = New System.Drawing.Point(154, 3)
        Me.cmdUpdateExe.Name = "cmdUpdateExe"
        Me.cmdUpdateExe.Size = New System.Drawing.Size(88, 38)
        Me.cmdUpdateExe.TabIndex = 6
        Me.cmdUpdateExe.Text = "版本更新"
        Me.cmdUpdateExe.UseVisualStyleBackColor = False
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTitle.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(265, 3)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(300, 35)
        Me.lblTitle.TabIndex = 5
        Me.lblTitle.Text = "AP系統維護工具"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblProgID
        '
        Me.lblProgID.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblProgID.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgID.Location = New System.Drawing.Point(8, 9)
        Me.lblProgID.Name = "lblProgID"
        Me.lblProgID.Size = New System.Drawing.Size(110, 26)
        Me.lblProgID.TabIndex = 4
        Me.lblProgID.Text = "lblProgID"
        Me.lblProgID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDate
        '
        Me.lblDate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblDate.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.Location = New System.Drawing.Point(643, 6)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(146, 26)
        Me.lblDate.TabIndex = 2
        Me.lblDate.Text = "2014-09-11"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlMain.Controls.Add(Me.TabPage)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 40)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(830, 553)
        Me.pnlMain.TabIndex = 3
        '
        'TabPage
        '
        Me.TabPage.Controls.Add(Me.pag1)
        Me.TabPage.Controls.Add(Me.pag2)
        Me.TabPage.Controls.Add(Me.pag3)
        Me.TabPage.Controls.Add(Me.pag4)
        Me.TabPage.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage.ItemSize = New System.Drawing.Size(135, 36)
        Me.TabPage.Location = New System.Drawing.Point(3, 2)
        Me.TabPage.Name = "TabPage"
        Me.TabPage.SelectedIndex = 3
        Me.TabPage.Size = New System.Drawing.Size(823, 505)
        Me.TabPage.TabIndex = 3
        Me.TabPage.TabsSpacing = 1
        Me.TabPage.TabStyle = CType(4, C1.Win.C1Command.TabStyleEnum)
        Me.TabPage.VisualStyleBase = CType(11, C1.Win.C1Command.VisualStyle)
        '
        'pag1
        '
        Me.pag1.CaptionText = "TabPage1"
        Me.pag1.Controls.Add(Me.cmdTaskMgr)
        Me.pag1.Controls.Add(Me.cmdUploadCust)
        Me.pag1.Controls.Add(Me.cmdAttachDB)
        Me.pag1.Controls.Add(Me.cmdRepairDB)
        Me.pag1.Controls.Add(Me.cmdCheckDB)
        Me.pag1.Controls.Add(Me.cmdStartSQL)
        Me.pag1.Controls.Add(Me.cmdStopSQL)
        Me.pag1.Controls.Add(Me.cmdInitSQLData)
        Me.pag1.Controls.Add(Me.cmdBackupSQLData)
        Me.pag1.Controls.Add(Me.cmdDetachDB)
        Me.pag1.Controls.Add(Me.cmdSQLmangr)
        Me.pag1.Controls.Add(Me.cmdInternetTest)
        Me.pag1.Controls.Add(Me.txtP0)
        Me.pag1.Location = New System.Drawing.Point(1, 39)
        Me.pag1.Name = "pag1"
        Me.pag1.Size = New System.Drawing.Size(821, 465)
        Me.pag1.TabIndex = 0
        Me.pag1.Text = "系統資訊"
        '
        'cmdTaskMgr
        '
        Me.cmdTaskMgr.BackColor = System.Drawing.Color.Yellow
        Me.cmdTaskMgr.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdTaskMgr.Location = New System.Drawing.Point(689, 405)
        Me.cmdTaskMgr.Name = "cmdTaskMgr"
        Me.cmdTaskMgr.Size = New System.Drawing.Size(109, 38)
        Me.cmdTaskMgr.TabIndex = 38
        Me.cmdTaskMgr.Text = "工作管理員"
        Me.cmdTaskMgr.UseVisualStyleBackColor = False
        '
        'cmdUploadCust
        '
        Me.cmdUploadCust.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdUploadCust.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdUploadCust.Location = New System.Drawing.Point(691, 166)
        Me.cmdUploadCust.Name = "cmdUploadCust"
        Me.cmdUploadCust.Size = New System.Drawing.Size(109, 38)
        Me.cmdUploadCust.TabIndex = 37
        Me.cmdUploadCust.Text = "檔案上傳"
        Me.cmdUploadCust.UseVisualStyleBackColor = False
        '
        'cmdAttachDB
        '
        Me.cmdAttachDB.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdAttachDB.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdAttachDB.Location = New System.Drawing.Point(691, 122)
        Me.cmdAttachDB.Name = "cmdAttachDB"
        Me.cmdAttachDB.Size = New System.Drawing.Size(109, 38)
        Me.cmdAttachDB.TabIndex = 36
        Me.cmdAttachDB.Text = "掛載 SQLData"
        Me.cmdAttachDB.UseVisualStyleBackColor = False
        '
        'cmdRepairDB
        '
        Me.cmdRepairDB.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRepairDB.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdRepairDB.Location = New System.Drawing.Point(691, 13)
        Me.cmdRepairDB.Name = "cmdRepairDB"
        Me.cmdRepairDB.Size = New System.Drawing.Size(109, 38)
        Me.cmdRepairDB.TabIndex = 35
        Me.cmdRepairDB.Text = "修復資料庫"
        Me.cmdRepairDB.UseVisualStyleBackColor = False
        '
        'cmdCheckDB
        '
        Me.cmdCheckDB.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdCheckDB.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCheckDB.Location = New System.Drawing.Point(558, 13)
        Me.cmdCheckDB.Name = "cmdCheckDB"
        Me.cmdCheckDB.Size = New System.Drawing.Size(110, 38)
        Me.cmdCheckDB.TabIndex = 34
        Me.cmdCheckDB.Text = "檢查資料庫"
        Me.cmdCheckDB.UseVisualStyleBackColor = False
        '
        'cmdStartSQL
        '
        Me.cmdStartSQL.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdStartSQL.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdStartSQL.Location = New System.Drawing.Point(690, 304)
        Me.cmdStartSQL.Name = "cmdStartSQL"
        Me.cmdStartSQL.Size = New System.Drawing.Size(109, 38)
        Me.cmdStartSQL.TabIndex = 33
        Me.cmdStartSQL.Text = "重啟SQL服務"
        Me.cmdStartSQL.UseVisualStyleBackColor = False
        '
        'cmdStopSQL
        '
        Me.cmdStopSQL.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdStopSQL.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdStopSQL.Location = New System.Drawing.Point(690, 260)
        Me.cmdStopSQL.Name = "cmdStopSQL"
        Me.cmdStopSQL.Size = New System.Drawing.Size(109, 38)
        Me.cmdStopSQL.TabIndex = 32
        Me.cmdStopSQL.Text = "停止SQL服務"
        Me.cmdStopSQL.UseVisualStyleBackColor = False
        '
        'cmdInitSQLData
        '
        Me.cmdInitSQLData.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdInitSQLData.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdInitSQLData.Location = New System.Drawing.Point(557, 210)
        Me.cmdInitSQLData.Name = "cmdInitSQLData"
        Me.cmdInitSQLData.Size = New System.Drawing.Size(110, 38)
        Me.cmdInitSQLData.TabIndex = 31
        Me.cmdInitSQLData.Text = "重建SQLData"
        Me.cmdInitSQLData.UseVisualStyleBackColor = False
        '
        'cmdBackupSQLData
        '
        Me.cmdBackupSQLData.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdBackupSQLData.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdBackupSQLData.Location = New System.Drawing.Point(557, 166)
        Me.cmdBackupSQLData.Name = "cmdBackupSQLData"
        Me.cmdBackupSQLData.Size = New System.Drawing.Size(110, 38)
        Me.cmdBackupSQLData.TabIndex = 30
        Me.cmdBackupSQLData.Text = "備份SQLData"
        Me.cmdBackupSQLData.UseVisualStyleBackColor = False
        '
        'cmdDetachDB
        '
        Me.cmdDetachDB.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdDetachDB.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdDetachDB.Location = New System.Drawing.Point(557, 122)
        Me.cmdDetachDB.Name = "cmdDetachDB"
        Me.cmdDetachDB.Size = New System.Drawing.Size(110, 38)
        Me.cmdDetachDB.TabIndex = 29
        Me.cmdDetachDB.Text = "卸載SQLData"
        Me.cmdDetachDB.UseVisualStyleBackColor = False
        '
        'cmdSQLmangr
        '
        Me.cmdSQLmangr.BackColor = System.Drawing.Color.Yellow
        Me.cmdSQLmangr.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdSQLmangr.Location = New System.Drawing.Point(689, 361)
        Me.cmdSQLmangr.Name = "cmdSQLmangr"
        Me.cmdSQLmangr.Size = New System.Drawing.Size(109, 38)
        Me.cmdSQLmangr.TabIndex = 28
        Me.cmdSQLmangr.Text = "SQL管理員"
        Me.cmdSQLmangr.UseVisualStyleBackColor = False
        '
        'cmdInternetTest
        '
        Me.cmdInternetTest.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdInternetTest.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdInternetTest.Location = New System.Drawing.Point(558, 411)
        Me.cmdInternetTest.Name = "cmdInternetTest"
        Me.cmdInternetTest.Size = New System.Drawing.Size(109, 38)
        Me.cmdInternetTest.TabIndex = 27
        Me.cmdInternetTest.Text = "測試對外連線"
        Me.cmdInternetTest.UseVisualStyleBackColor = False
        '
        'txtP0
        '
        Me.txtP0.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtP0.Location = New System.Drawing.Point(10, 13)
        Me.txtP0.Multiline = True
        Me.txtP0.Name = "txtP0"
        Me.txtP0.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtP0.Size = New System.Drawing.Size(529, 436)
        Me.txtP0.TabIndex = 2
        '
        'pag2
        '
        Me.pag2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pag2.Controls.Add(Me.cmdCopyEXE)
        Me.pag2.Controls.Add(Me.cmdDiskMgmt)
        Me.pag2.Controls.Add(Me.cmdInstallJRE)
        Me.pag2.Controls.Add(Me.cmdRecoverWS)
        Me.pag2.Controls.Add(Me.cmdViewPOStxt)
        Me.pag2.Controls.Add(Me.cmdRestoreReg)
        Me.pag2.Controls.Add(Me.cmdClearInvE)
        Me.pag2.Controls.Add(Me.cmdRestoreInvE)
        Me.pag2.Controls.Add(Me.cmdRestoreDB)
        Me.pag2.Controls.Add(Me.Label1)
        Me.pag2.Controls.Add(Me.cboUsbDiskD)
        Me.pag2.Controls.Add(Me.Label3)
        Me.pag2.Controls.Add(Me.cboUsbDiskC)
        Me.pag2.Controls.Add(Me.txtP1)
        Me.pag2.Controls.Add(Me.cmdRecoverPOS)
        Me.pag2.Location = New System.Drawing.Point(1, 39)
        Me.pag2.Name = "pag2"
        Me.pag2.Size = New System.Drawing.Size(821, 465)
        Me.pag2.TabBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pag2.TabIndex = 1
        Me.pag2.Text = "系統復原"
        '
        'cmdCopyEXE
        '
        Me.cmdCopyEXE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdCopyEXE.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCopyEXE.Location = New System.Drawing.Point(661, 122)
        Me.cmdCopyEXE.Name = "cmdCopyEXE"
        Me.cmdCopyEXE.Size = New System.Drawing.Size(138, 38)
        Me.cmdCopyEXE.TabIndex = 41
        Me.cmdCopyEXE.Text = "複製舊機EXE"
        Me.cmdCopyEXE.UseVisualStyleBackColor = False
        '
        'cmdDiskMgmt
        '
        Me.cmdDiskMgmt.BackColor = System.Drawing.Color.Yellow
        Me.cmdDiskMgmt.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdDiskMgmt.Location = New System.Drawing.Point(711, 3)
        Me.cmdDiskMgmt.Name = "cmdDiskMgmt"
        Me.cmdDiskMgmt.Size = New System.Drawing.Size(104, 38)
        Me.cmdDiskMgmt.TabIndex = 40
        Me.cmdDiskMgmt.Text = "磁碟機管理"
        Me.cmdDiskMgmt.UseVisualStyleBackColor = False
        '
        'cmdInstallJRE
        '
        Me.cmdInstallJRE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdInstallJRE.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdInstallJRE.Location = New System.Drawing.Point(661, 166)
        Me.cmdInstallJRE.Name = "cmdInstallJRE"
        Me.cmdInstallJRE.Size = New System.Drawing.Size(138, 38)
        Me.cmdInstallJRE.TabIndex = 32
        Me.cmdInstallJRE.Text = "安裝JRE/InvSrv"
        Me.cmdInstallJRE.UseVisualStyleBackColor = False
        '
        'cmdRecoverWS
        '
        Me.cmdRecoverWS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRecoverWS.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdRecoverWS.Location = New System.Drawing.Point(643, 59)
        Me.cmdRecoverWS.Name = "cmdRecoverWS"
        Me.cmdRecoverWS.Size = New System.Drawing.Size(138, 38)
        Me.cmdRecoverWS.TabIndex = 31
        Me.cmdRecoverWS.Text = "系統還原(工作站)"
        Me.cmdRecoverWS.UseVisualStyleBackColor = False
        '
        'cmdViewPOStxt
        '
        Me.cmdViewPOStxt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdViewPOStxt.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdViewPOStxt.Location = New System.Drawing.Point(661, 413)
        Me.cmdViewPOStxt.Name = "cmdViewPOStxt"
        Me.cmdViewPOStxt.Size = New System.Drawing.Size(138, 38)
        Me.cmdViewPOStxt.TabIndex = 30
        Me.cmdViewPOStxt.Text = "查看原POS設定檔"
        Me.cmdViewPOStxt.UseVisualStyleBackColor = False
        '
        'cmdRestoreReg
        '
        Me.cmdRestoreReg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRestoreReg.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdRestoreReg.Location = New System.Drawing.Point(661, 254)
        Me.cmdRestoreReg.Name = "cmdRestoreReg"
        Me.cmdRestoreReg.Size = New System.Drawing.Size(138, 41)
        Me.cmdRestoreReg.TabIndex = 29
        Me.cmdRestoreReg.Text = "還原本機設定Reg"
        Me.cmdRestoreReg.UseVisualStyleBackColor = False
        '
        'cmdClearInvE
        '
        Me.cmdClearInvE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdClearInvE.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdClearInvE.Location = New System.Drawing.Point(661, 345)
        Me.cmdClearInvE.Name = "cmdClearInvE"
        Me.cmdClearInvE.Size = New System.Drawing.Size(138, 38)
        Me.cmdClearInvE.TabIndex = 28
        Me.cmdClearInvE.Text = "清除電子發票設定"
        Me.cmdClearInvE.UseVisualStyleBackColor = False
        '
        'cmdRestoreInvE
        '
        Me.cmdRestoreInvE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRestoreInvE.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdRestoreInvE.Location = New System.Drawing.Point(661, 301)
        Me.cmdRestoreInvE.Name = "cmdRestoreInvE"
        Me.cmdRestoreInvE.Size = New System.Drawing.Size(138, 38)
        Me.cmdRestoreInvE.TabIndex = 27
        Me.cmdRestoreInvE.Text = "還原InvE設定"
        Me.cmdRestoreInvE.UseVisualStyleBackColor = False
        '
        'cmdRestoreDB
        '
        Me.cmdRestoreDB.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRestoreDB.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdRestoreDB.Location = New System.Drawing.Point(661, 210)
        Me.cmdRestoreDB.Name = "cmdRestoreDB"
        Me.cmdRestoreDB.Size = New System.Drawing.Size(138, 38)
        Me.cmdRestoreDB.TabIndex = 26
        Me.cmdRestoreDB.Text = "還原資料庫"
        Me.cmdRestoreDB.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label1.Location = New System.Drawing.Point(157, 59)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 16)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "原POS硬碟D:\"
        '
        'cboUsbDiskD
        '
        Me.cboUsbDiskD.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cboUsbDiskD.FormattingEnabled = True
        Me.cboUsbDiskD.Location = New System.Drawing.Point(275, 59)
        Me.cboUsbDiskD.Name = "cboUsbDiskD"
        Me.cboUsbDiskD.Size = New System.Drawing.Size(135, 23)
        Me.cboUsbDiskD.TabIndex = 24
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label3.Location = New System.Drawing.Point(139, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(105, 16)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "原POS硬碟 C:\"
        '
        'cboUsbDiskC
        '
        Me.cboUsbDiskC.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cboUsbDiskC.FormattingEnabled = True
        Me.cboUsbDiskC.Location = New System.Drawing.Point(250, 19)
        Me.cboUsbDiskC.Name = "cboUsbDiskC"
        Me.cboUsbDiskC.Size = New System.Drawing.Size(135, 23)
        Me.cboUsbDiskC.TabIndex = 22
        '
        'txtP1
        '
        Me.txtP1.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtP1.ForeColor = System.Drawing.Color.Red
        Me.txtP1.Location = New System.Drawing.Point(8, 109)
        Me.txtP1.Multiline = True
        Me.txtP1.Name = "txtP1"
        Me.txtP1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtP1.Size = New System.Drawing.Size(630, 353)
        Me.txtP1.TabIndex = 19
        '
        'cmdRecoverPOS
        '
        Me.cmdRecoverPOS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRecoverPOS.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdRecoverPOS.Location = New System.Drawing.Point(440, 50)
        Me.cmdRecoverPOS.Name = "cmdRecoverPOS"
        Me.cmdRecoverPOS.Size = New System.Drawing.Size(178, 38)
        Me.cmdRecoverPOS.TabIndex = 18
        Me.cmdRecoverPOS.Text = "換機後系統還原(主機)"
        Me.cmdRecoverPOS.UseVisualStyleBackColor = False
        '
        'pag3
        '
        Me.pag3.Controls.Add(Me.cmdFixInvE_FIBO)
        Me.pag3.Controls.Add(Me.cmdFixOPdate)
        Me.pag3.Controls.Add(Me.cmdFixInvE_RPSC)
        Me.pag3.Controls.Add(Me.chkFixOnly)
        Me.pag3.Controls.Add(Me.cmdFix200804)
        Me.pag3.Controls.Add(Me.txtDateE)
        Me.pag3.Controls.Add(Me.txtDateB)
        Me.pag3.Controls.Add(Me.Label2)
        Me.pag3.Controls.Add(Me.Label4)
        Me.pag3.Controls.Add(Me.cmdUpdateAP7EXE)
        Me.pag3.Controls.Add(Me.cmdUpdateBK35EXE)
        Me.pag3.Controls.Add(Me.cmdUpdateOtherEXE)
        Me.pag3.Controls.Add(Me.txtP2)
        Me.pag3.Controls.Add(Me.cmdUpdateSelectEXE)
        Me.pag3.Controls.Add(Me.fgBK35EXE)
        Me.pag3.Controls.Add(Me.fgCheckInv)
        Me.pag3.Location = New System.Drawing.Point(1, 39)
        Me.pag3.Name = "pag3"
        Me.pag3.Size = New System.Drawing.Size(821, 465)
        Me.pag3.TabIndex = 2
        Me.pag3.Text = "資料庫維護"
        '
        'cmdFixInvE_FIBO
        '
        Me.cmdFixInvE_FIBO.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdFixInvE_FIBO.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdFixInvE_FIBO.Location = New System.Drawing.Point(534, 262)
        Me.cmdFixInvE_FIBO.Name = "cmdFixInvE_FIBO"
        Me.cmdFixInvE_FIBO.Size = New System.Drawing.Size(128, 46)
        Me.cmdFixInvE_FIBO.TabIndex = 46
        Me.cmdFixInvE_FIBO.Text = "FIBO發票重轉"
        Me.cmdFixInvE_FIBO.UseVisualStyleBackColor = False
        '
        'cmdFixOPdate
        '
        Me.cmdFixOPdate.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdFixOPdate.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdFixOPdate.Location = New System.Drawing.Point(30, 23)
        Me.cmdFixOPdate.Name = "cmdFixOPdate"
        Me.cmdFixOPdate.Size = New System.Drawing.Size(208, 46)
        Me.cmdFixOPdate.TabIndex = 45
        Me.cmdFixOPdate.Text = "修正日結未完成(補OPdate)"
        Me.cmdFixOPdate.UseVisualStyleBackColor = False
        '
        'cmdFixInvE_RPSC
        '
        Me.cmdFixInvE_RPSC.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdFixInvE_RPSC.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdFixInvE_RPSC.Location = New System.Drawing.Point(577, 143)
        Me.cmdFixInvE_RPSC.Name = "cmdFixInvE_RPSC"
        Me.cmdFixInvE_RPSC.Size = New System.Drawing.Size(208, 46)
        Me.cmdFixInvE_RPSC.TabIndex = 43
        Me.cmdFixInvE_RPSC.Text = "發票稅額修正重轉(NT)"
        Me.cmdFixInvE_RPSC.UseVisualStyleBackColor = False
        '
        'chkFixOnly
        '
        Me.chkFixOnly.AutoSize = True
        Me.chkFixOnly.Location = New System.Drawing.Point(623, 114)
        Me.chkFixOnly.Name = "chkFixOnly"
        Me.chkFixOnly.Size = New System.Drawing.Size(140, 23)
        Me.chkFixOnly.TabIndex = 42
        Me.chkFixOnly.Text = "只轉出錯誤發票"
        Me.chkFixOnly.UseVisualStyleBackColor = True
        '
        'cmdFix200804
        '
        Me.cmdFix200804.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdFix200804.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdFix200804.Location = New System.Drawing.Point(577, 62)
        Me.cmdFix200804.Name = "cmdFix200804"
        Me.cmdFix200804.Size = New System.Drawing.Size(208, 46)
        Me.cmdFix200804.TabIndex = 41
        Me.cmdFix200804.Text = "發票稅額修正重轉"
        Me.cmdFix200804.UseVisualStyleBackColor = False
        '
        'txtDateE
        '
        Me.txtDateE.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDateE.Font = New System.Drawing.Font("新細明體", 12.0!)
        Me.txtDateE.Location = New System.Drawing.Point(706, 20)
        Me.txtDateE.Name = "txtDateE"
        Me.txtDateE.ReadOnly = True
        Me.txtDateE.Size = New System.Drawing.Size(93, 27)
        Me.txtDateE.TabIndex = 40
        Me.txtDateE.Text = "105/3/8"
        Me.txtDateE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDateB
        '
        Me.txtDateB.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDateB.Font = New System.Drawing.Font("新細明體", 12.0!)
        Me.txtDateB.Location = New System.Drawing.Point(556, 20)
        Me.txtDateB.Name = "txtDateB"
        Me.txtDateB.ReadOnly = True
        Me.txtDateB.Size = New System.Drawing.Size(103, 27)
        Me.txtDateB.TabIndex = 39
        Me.txtDateB.Text = "105/3/8"
        Me.txtDateB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.Label2.Location = New System.Drawing.Point(665, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 19)
        Me.Label2.TabIndex = 38
        Me.Label2.Text = "-至-"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.Label4.Location = New System.Drawing.Point(475, 23)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(81, 19)
        Me.Label4.TabIndex = 37
        Me.Label4.Text = "資料日期:"
        '
        'cmdUpdateAP7EXE
        '
        Me.cmdUpdateAP7EXE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdUpdateAP7EXE.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdUpdateAP7EXE.Location = New System.Drawing.Point(597, 358)
        Me.cmdUpdateAP7EXE.Name = "cmdUpdateAP7EXE"
        Me.cmdUpdateAP7EXE.Size = New System.Drawing.Size(138, 46)
        Me.cmdUpdateAP7EXE.TabIndex = 36
        Me.cmdUpdateAP7EXE.Text = "更新AP7程式"
        Me.cmdUpdateAP7EXE.UseVisualStyleBackColor = False
        Me.cmdUpdateAP7EXE.Visible = False
        '
        'cmdUpdateBK35EXE
        '
        Me.cmdUpdateBK35EXE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdUpdateBK35EXE.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdUpdateBK35EXE.Location = New System.Drawing.Point(643, 342)
        Me.cmdUpdateBK35EXE.Name = "cmdUpdateBK35EXE"
        Me.cmdUpdateBK35EXE.Size = New System.Drawing.Size(138, 46)
        Me.cmdUpdateBK35EXE.TabIndex = 35
        Me.cmdUpdateBK35EXE.Text = "更新BK35程式"
        Me.cmdUpdateBK35EXE.UseVisualStyleBackColor = False
        Me.cmdUpdateBK35EXE.Visible = False
        '
        'cmdUpdateOtherEXE
        '
        Me.cmdUpdateOtherEXE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdUpdateOtherEXE.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdUpdateOtherEXE.Location = New System.Drawing.Point(676, 376)
        Me.cmdUpdateOtherEXE.Name = "cmdUpdateOtherEXE"
        Me.cmdUpdateOtherEXE.Size = New System.Drawing.Size(138, 46)
        Me.cmdUpdateOtherEXE.TabIndex = 34
        Me.cmdUpdateOtherEXE.Text = "更新BK服務程式"
        Me.cmdUpdateOtherEXE.UseVisualStyleBackColor = False
        Me.cmdUpdateOtherEXE.Visible = False
        '
        'txtP2
        '
        Me.txtP2.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtP2.ForeColor = System.Drawing.Color.Red
        Me.txtP2.Location = New System.Drawing.Point(20, 127)
        Me.txtP2.Multiline = True
        Me.txtP2.Name = "txtP2"
        Me.txtP2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtP2.Size = New System.Drawing.Size(508, 295)
        Me.txtP2.TabIndex = 33
        Me.txtP2.WordWrap = False
        '
        'cmdUpdateSelectEXE
        '
        Me.cmdUpdateSelectEXE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdUpdateSelectEXE.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdUpdateSelectEXE.Location = New System.Drawing.Point(305, 342)
        Me.cmdUpdateSelectEXE.Name = "cmdUpdateSelectEXE"
        Me.cmdUpdateSelectEXE.Size = New System.Drawing.Size(138, 46)
        Me.cmdUpdateSelectEXE.TabIndex = 32
        Me.cmdUpdateSelectEXE.Text = "更新指定程式"
        Me.cmdUpdateSelectEXE.UseVisualStyleBackColor = False
        Me.cmdUpdateSelectEXE.Visible = False
        '
        'fgBK35EXE
        '
        Me.fgBK35EXE.Cols = 1
        Me.fgBK35EXE.ColumnInfo = "1,0,0,0,0,130,Columns:"
        Me.fgBK35EXE.ExtendLastCol = True
        Me.fgBK35EXE.FixedCols = 0
        Me.fgBK35EXE.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgBK35EXE.Location = New System.Drawing.Point(20, 289)
        Me.fgBK35EXE.Name = "fgBK35EXE"
        Me.fgBK35EXE.NodeClosedPicture = Nothing
        Me.fgBK35EXE.NodeOpenPicture = Nothing
        Me.fgBK35EXE.OutlineCol = -1
        Me.fgBK35EXE.RowHeightMin = 30
        Me.fgBK35EXE.SelectionMode = CType(1, C1.Win.C1FlexGrid.Classic.SelModeSettings)
        Me.fgBK35EXE.Size = New System.Drawing.Size(279, 155)
        Me.fgBK35EXE.StyleInfo = resources.GetString("fgBK35EXE.StyleInfo")
        Me.fgBK35EXE.TabIndex = 23
        Me.fgBK35EXE.TreeColor = System.Drawing.Color.DarkGray
        Me.fgBK35EXE.Visible = False
        Me.fgBK35EXE.VisualStyle = CType(5, C1.Win.C1FlexGrid.VisualStyle)
        '
        'fgCheckInv
        '
        Me.fgCheckInv.Cols = 9
        Me.fgCheckInv.ColumnInfo = "9,0,0,0,0,130,Columns:"
        Me.fgCheckInv.ExtendLastCol = True
        Me.fgCheckInv.FixedCols = 0
        Me.fgCheckInv.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgCheckInv.Location = New System.Drawing.Point(275, 272)
        Me.fgCheckInv.Name = "fgCheckInv"
        Me.fgCheckInv.NodeClosedPicture = Nothing
        Me.fgCheckInv.NodeOpenPicture = Nothing
        Me.fgCheckInv.OutlineCol = -1
        Me.fgCheckInv.RowHeightMin = 30
        Me.fgCheckInv.SelectionMode = CType(1, C1.Win.C1FlexGrid.Classic.SelModeSettings)
        Me.fgCheckInv.Size = New System.Drawing.Size(524, 162)
        Me.fgCheckInv.StyleInfo = resources.GetString("fgCheckInv.StyleInfo")
        Me.fgCheckInv.TabIndex = 44
        Me.fgCheckInv.TreeColor = System.Drawing.Color.DarkGray
        Me.fgCheckInv.Visible = False
        Me.fgCheckInv.VisualStyle = CType(5, C1.Win.C1FlexGrid.VisualStyle)
        '
        'pag4
        '
        Me.pag4.Controls.Add(Me.fgList)
        Me.pag4.Location = New System.Drawing.Point(1, 39)
        Me.pag4.Name = "pag4"
        Me.pag4.Size = New System.Drawing.Size(821, 465)
        Me.pag4.TabIndex = 3
        Me.pag4.Text = "第1页"
        '
        'fgList
        '
        Me.fgList.ColumnInfo = "10,0,0,0,0,130,Columns:"
        Me.fgList.ExtendLastCol = True
        Me.fgList.FixedCols = 0
        Me.fgList.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgList.Location = New System.Drawing.Point(226, 181)
        Me.fgList.Name = "fgList"
        Me.fgList.NodeClosedPicture = Nothing
        Me.fgList.NodeOpenPicture = Nothing
        Me.fgList.OutlineCol = -1
        Me.fgList.RowHeightMin = 30
        Me.fgList.SelectionMode = CType(1, C1.Win.C1FlexGrid.Classic.SelModeSettings)
        Me.fgList.Size = New System.Drawing.Size(464, 144)
        Me.fgList.StyleInfo = resources.GetString("fgList.StyleInfo")
        Me.fgList.TabIndex = 22
        Me.fgList.TreeColor = System.Drawing.Color.DarkGray
        Me.fgList.VisualStyle = CType(5, C1.Win.C1FlexGrid.VisualStyle)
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
        'fmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(830, 593)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlTop)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.Name = "fmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "fmMain"
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        CType(Me.TabPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage.ResumeLayout(False)
        Me.pag1.ResumeLayout(False)
        Me.pag1.PerformLayout()
        Me.pag2.ResumeLayout(False)
        Me.pag2.PerformLayout()
        Me.pag3.ResumeLayout(False)
        Me.pag3.PerformLayout()
        CType(Me.fgBK35EXE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgCheckInv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pag4.ResumeLayout(False)
        CType(Me.fgList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
