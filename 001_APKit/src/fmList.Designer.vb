<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmList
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
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lvCust = New System.Windows.Forms.ListView()
        Me.cmdEditID = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdCancel.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(452, 281)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(88, 38)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "離開"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdOK.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(452, 154)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(88, 38)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "確定"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'lvCust
        '
        Me.lvCust.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvCust.FullRowSelect = True
        Me.lvCust.GridLines = True
        Me.lvCust.Location = New System.Drawing.Point(12, 12)
        Me.lvCust.MultiSelect = False
        Me.lvCust.Name = "lvCust"
        Me.lvCust.Size = New System.Drawing.Size(418, 470)
        Me.lvCust.TabIndex = 6
        Me.lvCust.UseCompatibleStateImageBehavior = False
        Me.lvCust.View = System.Windows.Forms.View.Details
        '
        'cmdEditID
        '
        Me.cmdEditID.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdEditID.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdEditID.Location = New System.Drawing.Point(452, 344)
        Me.cmdEditID.Name = "cmdEditID"
        Me.cmdEditID.Size = New System.Drawing.Size(88, 38)
        Me.cmdEditID.TabIndex = 7
        Me.cmdEditID.Text = "編輯"
        Me.cmdEditID.UseVisualStyleBackColor = False
        '
        'fmList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(561, 494)
        Me.Controls.Add(Me.cmdEditID)
        Me.Controls.Add(Me.lvCust)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Name = "fmList"
        Me.Text = "fmList"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lvCust As System.Windows.Forms.ListView
    Friend WithEvents cmdEditID As System.Windows.Forms.Button
End Class
