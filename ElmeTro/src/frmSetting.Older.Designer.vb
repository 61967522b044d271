<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetting
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtLedgerID = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.lblCompanyID = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.LedgerID = New System.Windows.Forms.Label()
        Me.lblPortNo = New System.Windows.Forms.Label()
        Me.lblIpAdd = New System.Windows.Forms.Label()
        Me.lblCompanyName = New System.Windows.Forms.TextBox()
        Me.LvSetting = New System.Windows.Forms.ListView()
        Me.pnlSetting = New System.Windows.Forms.Panel()
        Me.pnlVStatus = New System.Windows.Forms.Panel()
        Me.rbtStatus2 = New System.Windows.Forms.RadioButton()
        Me.rbtStatus1 = New System.Windows.Forms.RadioButton()
        Me.rbtStatus = New System.Windows.Forms.RadioButton()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.pnlSetting.SuspendLayout()
        Me.pnlVStatus.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txtLedgerID)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.lblCompanyID)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.LedgerID)
        Me.Panel1.Controls.Add(Me.lblPortNo)
        Me.Panel1.Controls.Add(Me.lblIpAdd)
        Me.Panel1.Controls.Add(Me.lblCompanyName)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(5, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(412, 53)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(218, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "ElmeTro ID : "
        '
        'txtLedgerID
        '
        Me.txtLedgerID.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLedgerID.Location = New System.Drawing.Point(313, 27)
        Me.txtLedgerID.Name = "txtLedgerID"
        Me.txtLedgerID.ReadOnly = True
        Me.txtLedgerID.Size = New System.Drawing.Size(91, 21)
        Me.txtLedgerID.TabIndex = 7
        Me.txtLedgerID.Text = "ElmeTro ID"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(5, 26)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(115, 23)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Generate Api Key"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'lblCompanyID
        '
        Me.lblCompanyID.AutoSize = True
        Me.lblCompanyID.Location = New System.Drawing.Point(212, 8)
        Me.lblCompanyID.Name = "lblCompanyID"
        Me.lblCompanyID.Size = New System.Drawing.Size(62, 13)
        Me.lblCompanyID.TabIndex = 5
        Me.lblCompanyID.Text = "CompanyID"
        Me.lblCompanyID.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(341, 2)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(66, 23)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Edit Name"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'LedgerID
        '
        Me.LedgerID.AutoSize = True
        Me.LedgerID.Location = New System.Drawing.Point(357, 9)
        Me.LedgerID.Name = "LedgerID"
        Me.LedgerID.Size = New System.Drawing.Size(0, 13)
        Me.LedgerID.TabIndex = 3
        Me.LedgerID.Visible = False
        '
        'lblPortNo
        '
        Me.lblPortNo.AutoSize = True
        Me.lblPortNo.Location = New System.Drawing.Point(327, 9)
        Me.lblPortNo.Name = "lblPortNo"
        Me.lblPortNo.Size = New System.Drawing.Size(40, 13)
        Me.lblPortNo.TabIndex = 2
        Me.lblPortNo.Text = "PortNo"
        Me.lblPortNo.Visible = False
        '
        'lblIpAdd
        '
        Me.lblIpAdd.AutoSize = True
        Me.lblIpAdd.Location = New System.Drawing.Point(290, 9)
        Me.lblIpAdd.Name = "lblIpAdd"
        Me.lblIpAdd.Size = New System.Drawing.Size(34, 13)
        Me.lblIpAdd.TabIndex = 1
        Me.lblIpAdd.Text = "ipAdd"
        Me.lblIpAdd.Visible = False
        '
        'lblCompanyName
        '
        Me.lblCompanyName.Enabled = False
        Me.lblCompanyName.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompanyName.Location = New System.Drawing.Point(5, 3)
        Me.lblCompanyName.Name = "lblCompanyName"
        Me.lblCompanyName.Size = New System.Drawing.Size(328, 21)
        Me.lblCompanyName.TabIndex = 0
        Me.lblCompanyName.Text = "LedgerName"
        '
        'LvSetting
        '
        Me.LvSetting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvSetting.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LvSetting.Location = New System.Drawing.Point(5, 5)
        Me.LvSetting.Name = "LvSetting"
        Me.LvSetting.Size = New System.Drawing.Size(402, 195)
        Me.LvSetting.TabIndex = 3
        Me.LvSetting.UseCompatibleStateImageBehavior = False
        '
        'pnlSetting
        '
        Me.pnlSetting.Controls.Add(Me.LvSetting)
        Me.pnlSetting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSetting.Location = New System.Drawing.Point(5, 58)
        Me.pnlSetting.Name = "pnlSetting"
        Me.pnlSetting.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlSetting.Size = New System.Drawing.Size(412, 205)
        Me.pnlSetting.TabIndex = 3
        '
        'pnlVStatus
        '
        Me.pnlVStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlVStatus.Controls.Add(Me.rbtStatus2)
        Me.pnlVStatus.Controls.Add(Me.rbtStatus1)
        Me.pnlVStatus.Controls.Add(Me.rbtStatus)
        Me.pnlVStatus.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlVStatus.Location = New System.Drawing.Point(176, 96)
        Me.pnlVStatus.Name = "pnlVStatus"
        Me.pnlVStatus.Size = New System.Drawing.Size(75, 70)
        Me.pnlVStatus.TabIndex = 7
        Me.pnlVStatus.Visible = False
        '
        'rbtStatus2
        '
        Me.rbtStatus2.AutoSize = True
        Me.rbtStatus2.Location = New System.Drawing.Point(4, 46)
        Me.rbtStatus2.Name = "rbtStatus2"
        Me.rbtStatus2.Size = New System.Drawing.Size(59, 17)
        Me.rbtStatus2.TabIndex = 8
        Me.rbtStatus2.TabStop = True
        Me.rbtStatus2.Text = "Never"
        Me.rbtStatus2.UseVisualStyleBackColor = True
        '
        'rbtStatus1
        '
        Me.rbtStatus1.AutoSize = True
        Me.rbtStatus1.Location = New System.Drawing.Point(4, 25)
        Me.rbtStatus1.Name = "rbtStatus1"
        Me.rbtStatus1.Size = New System.Drawing.Size(65, 17)
        Me.rbtStatus1.TabIndex = 7
        Me.rbtStatus1.TabStop = True
        Me.rbtStatus1.Text = "Always"
        Me.rbtStatus1.UseVisualStyleBackColor = True
        '
        'rbtStatus
        '
        Me.rbtStatus.AutoSize = True
        Me.rbtStatus.Location = New System.Drawing.Point(4, 5)
        Me.rbtStatus.Name = "rbtStatus"
        Me.rbtStatus.Size = New System.Drawing.Size(66, 17)
        Me.rbtStatus.TabIndex = 6
        Me.rbtStatus.TabStop = True
        Me.rbtStatus.Text = "Ask Me"
        Me.rbtStatus.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.lblStatus)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(5, 263)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(412, 25)
        Me.Panel3.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(0, 13)
        Me.Label3.TabIndex = 0
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(10, 6)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblStatus.TabIndex = 9
        '
        'frmSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(422, 293)
        Me.Controls.Add(Me.pnlVStatus)
        Me.Controls.Add(Me.pnlSetting)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmSetting"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.Text = "CompanyName"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlSetting.ResumeLayout(False)
        Me.pnlVStatus.ResumeLayout(False)
        Me.pnlVStatus.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
