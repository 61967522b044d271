Partial Class FrmBusy
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBusy))
        Me.LvFriendListMessage.Font = New System.Drawing.Font("Meiryo", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LvFriendListMessage.FullRowSelect = True
        Me.LvFriendListMessage.GridLines = True
        Me.LvFriendListMessage.Location = New System.Drawing.Point(5, 5)
        Me.LvFriendListMessage.Name = "LvFriendListMessage"
        Me.LvFriendListMessage.Size = New System.Drawing.Size(271, 415)
        Me.LvFriendListMessage.TabIndex = 1
        Me.LvFriendListMessage.UseCompatibleStateImageBehavior = False
        '
        'pnlLoading
        '
        Me.pnlLoading.BackColor = System.Drawing.Color.Transparent
        Me.pnlLoading.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLoading.Controls.Add(Me.lblLoading)
        Me.pnlLoading.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlLoading.Location = New System.Drawing.Point(5, 456)
        Me.pnlLoading.Name = "pnlLoading"
        Me.pnlLoading.Size = New System.Drawing.Size(890, 28)
        Me.pnlLoading.TabIndex = 55
        Me.pnlLoading.Visible = False
        '
        'lblLoading
        '
        Me.lblLoading.AutoSize = True
        Me.lblLoading.Location = New System.Drawing.Point(4, 6)
        Me.lblLoading.Name = "lblLoading"
        Me.lblLoading.Size = New System.Drawing.Size(105, 13)
        Me.lblLoading.TabIndex = 0
        Me.lblLoading.Text = "Please wait, Loading"
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.Controls.Add(Me.CmbCompany)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.txtPort)
        Me.Panel1.Controls.Add(Me.Button5)
        Me.Panel1.Controls.Add(Me.GroupBox3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel1.Size = New System.Drawing.Size(900, 66)
        Me.Panel1.TabIndex = 44
        '
        'CmbCompany
        '
        Me.CmbCompany.FormattingEnabled = True
        Me.CmbCompany.Location = New System.Drawing.Point(13, 1)
        Me.CmbCompany.Name = "CmbCompany"
        Me.CmbCompany.Size = New System.Drawing.Size(159, 21)
        Me.CmbCompany.TabIndex = 46
        Me.CmbCompany.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.btVerify)
        Me.GroupBox2.Controls.Add(Me.txtAccID)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(363, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(402, 56)
        Me.GroupBox2.TabIndex = 58
        Me.GroupBox2.TabStop = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(6, 10)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 13)
        Me.Label8.TabIndex = 58
        Me.Label8.Text = "Invite a company or user"
        '
        'btVerify
        '
        Me.btVerify.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btVerify.Location = New System.Drawing.Point(148, 28)
        Me.btVerify.Name = "btVerify"
        Me.btVerify.Size = New System.Drawing.Size(50, 24)
        Me.btVerify.TabIndex = 57
        Me.btVerify.Text = "&Invite"
        Me.btVerify.UseVisualStyleBackColor = True
        '
        'txtAccID
        '
        Me.txtAccID.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAccID.ForeColor = System.Drawing.Color.LightGray
        Me.txtAccID.Location = New System.Drawing.Point(10, 29)
        Me.txtAccID.Name = "txtAccID"
        Me.txtAccID.Size = New System.Drawing.Size(131, 21)
        Me.txtAccID.TabIndex = 56
        Me.txtAccID.Text = "ElmeTroID or MobileNo"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button14)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.lblConnectionState)
        Me.GroupBox1.Controls.Add(Me.lblCmpName)
        Me.GroupBox1.Controls.Add(Me.cmbStatus)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(5, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(358, 56)
        Me.GroupBox1.TabIndex = 57
        Me.GroupBox1.TabStop = False
        '
        'Button14
        '
        Me.Button14.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button14.Location = New System.Drawing.Point(264, 7)
        Me.Button14.Margin = New System.Windows.Forms.Padding(1)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(87, 23)
        Me.Button14.TabIndex = 60
        Me.Button14.Text = "Setting"
        Me.Button14.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(5, 10)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(253, 13)
        Me.Label9.TabIndex = 59
        Me.Label9.Text = "Connection to ElmeTro Network Server"
        Me.Label9.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(229, 36)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(34, 13)
        Me.Label7.TabIndex = 58
        Me.Label7.Text = "I am"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblConnectionState
        '
        Me.lblConnectionState.AutoSize = True
        Me.lblConnectionState.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConnectionState.Location = New System.Drawing.Point(5, 40)
        Me.lblConnectionState.Name = "lblConnectionState"
        Me.lblConnectionState.Size = New System.Drawing.Size(191, 12)
        Me.lblConnectionState.TabIndex = 57
        Me.lblConnectionState.Text = "Connection Status : Not Available"
        Me.lblConnectionState.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCmpName
        '
        Me.lblCmpName.AutoSize = True
        Me.lblCmpName.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCmpName.Location = New System.Drawing.Point(5, 15)
        Me.lblCmpName.Name = "lblCmpName"
        Me.lblCmpName.Size = New System.Drawing.Size(129, 17)
        Me.lblCmpName.TabIndex = 56
        Me.lblCmpName.Text = "Company Name"
        '
        'cmbStatus
        '
        Me.cmbStatus.FormattingEnabled = True
        Me.cmbStatus.Items.AddRange(New Object() {"Online", "Offline"})
        Me.cmbStatus.Location = New System.Drawing.Point(265, 31)
        Me.cmbStatus.Name = "cmbStatus"
        Me.cmbStatus.Size = New System.Drawing.Size(86, 21)
        Me.cmbStatus.TabIndex = 54
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(19, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 13)
        Me.Label1.TabIndex = 56
        Me.Label1.Text = "Welcome"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Label1.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(225, 36)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(71, 21)
        Me.Button1.TabIndex = 42
        Me.Button1.Text = "Connect"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(264, 36)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(45, 20)
        Me.txtPort.TabIndex = 49
        Me.txtPort.Text = "9000"
        Me.txtPort.Visible = False
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(177, 26)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(45, 22)
        Me.Button5.TabIndex = 47
        Me.Button5.Text = "Load"
        Me.Button5.UseVisualStyleBackColor = True
        Me.Button5.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.txtUserID)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupBox3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(765, 5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(130, 56)
        Me.GroupBox3.TabIndex = 59
        Me.GroupBox3.TabStop = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 10)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(114, 13)
        Me.Label10.TabIndex = 57
        Me.Label10.Text = "My ElmeTro ID"
        '
        'txtUserID
        '
        Me.txtUserID.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserID.Location = New System.Drawing.Point(11, 31)
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.ReadOnly = True
        Me.txtUserID.Size = New System.Drawing.Size(109, 21)
        Me.txtUserID.TabIndex = 56
        '
        'pnlFooter
        '
        Me.pnlFooter.BackgroundImage = CType(resources.GetObject("pnlFooter.BackgroundImage"), System.Drawing.Image)
        Me.pnlFooter.Controls.Add(Me.PicLogoZenbenor)
        Me.pnlFooter.Controls.Add(Me.lblTallyVersion)
        Me.pnlFooter.Controls.Add(Me.Label15)
        Me.pnlFooter.Controls.Add(Me.Label4)
        Me.pnlFooter.Controls.Add(Me.Label11)
        Me.pnlFooter.Controls.Add(Me.Label2)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(0, 555)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(900, 45)
        Me.pnlFooter.TabIndex = 46
        '
        'PicLogoZenbenor
        '
        Me.PicLogoZenbenor.Enabled = False
        Me.PicLogoZenbenor.Location = New System.Drawing.Point(569, 0)
        Me.PicLogoZenbenor.Name = "PicLogoZenbenor"
        Me.PicLogoZenbenor.Size = New System.Drawing.Size(188, 45)
        Me.PicLogoZenbenor.TabIndex = 64
        Me.PicLogoZenbenor.TabStop = False
        '
        'lblTallyVersion
        '
        Me.lblTallyVersion.AutoSize = True
        Me.lblTallyVersion.Font = New System.Drawing.Font("Verdana", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTallyVersion.Location = New System.Drawing.Point(335, 28)
        Me.lblTallyVersion.Name = "lblTallyVersion"
        Me.lblTallyVersion.Size = New System.Drawing.Size(31, 12)
        Me.lblTallyVersion.TabIndex = 60
        Me.lblTallyVersion.Text = "Busy"
        Me.lblTallyVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Verdana", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(11, 26)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(231, 12)
        Me.Label15.TabIndex = 59
        Me.Label15.Text = "ElmeTro Version 4.0 - For Busy Users"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(428, 6)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(44, 13)
        Me.Label4.TabIndex = 58
        Me.Label4.Text = "Label4"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label4.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(829, 7)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(51, 13)
        Me.Label11.TabIndex = 57
        Me.Label11.Text = "Label11"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label11.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.DarkRed
        Me.Label2.Location = New System.Drawing.Point(9, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 13)
        Me.Label2.TabIndex = 56
        Me.Label2.Text = "Status"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'pnlVoucher
        '
        Me.pnlVoucher.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlVoucher.Controls.Add(Me.LvVoucherDetail)
        Me.pnlVoucher.Controls.Add(Me.Panel18)
        Me.pnlVoucher.Controls.Add(Me.Panel17)
        Me.pnlVoucher.Controls.Add(Me.Panel15)
        Me.pnlVoucher.Controls.Add(Me.lblmasterid)
        Me.pnlVoucher.Controls.Add(Me.GUID)
        Me.pnlVoucher.Location = New System.Drawing.Point(158, 108)
        Me.pnlVoucher.Name = "pnlVoucher"
        Me.pnlVoucher.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlVoucher.Size = New System.Drawing.Size(571, 324)
        Me.pnlVoucher.TabIndex = 36
        Me.pnlVoucher.Visible = False
        '
        'LvVoucherDetail
        '
        Me.LvVoucherDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvVoucherDetail.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LvVoucherDetail.FullRowSelect = True
        Me.LvVoucherDetail.Location = New System.Drawing.Point(5, 74)
        Me.LvVoucherDetail.Name = "LvVoucherDetail"
        Me.LvVoucherDetail.Size = New System.Drawing.Size(559, 125)
        Me.LvVoucherDetail.TabIndex = 7
        Me.LvVoucherDetail.UseCompatibleStateImageBehavior = False
        '
        'Panel18
        '
        Me.Panel18.BackColor = System.Drawing.Color.Transparent
        Me.Panel18.Controls.Add(Me.txtVdate)
        Me.Panel18.Controls.Add(Me.lblPostType)
        Me.Panel18.Controls.Add(Me.Button3)
        Me.Panel18.Controls.Add(Me.lblVoucherType)
        Me.Panel18.Controls.Add(Me.lblPartyName)
        Me.Panel18.Controls.Add(Me.lblVDate)
        Me.Panel18.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel18.Location = New System.Drawing.Point(5, 5)
        Me.Panel18.Name = "Panel18"
        Me.Panel18.Size = New System.Drawing.Size(559, 69)
        Me.Panel18.TabIndex = 26
        '
        'txtVdate
        '
        Me.txtVdate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVdate.Location = New System.Drawing.Point(481, 39)
        Me.txtVdate.Mask = "00-00-0000"
        Me.txtVdate.Name = "txtVdate"
        Me.txtVdate.Size = New System.Drawing.Size(73, 21)
        Me.txtVdate.TabIndex = 27
        '
        'lblPostType
        '
        Me.lblPostType.AutoSize = True
        Me.lblPostType.BackColor = System.Drawing.Color.Transparent
        Me.lblPostType.Location = New System.Drawing.Point(7, 3)
        Me.lblPostType.Name = "lblPostType"
        Me.lblPostType.Size = New System.Drawing.Size(39, 13)
        Me.lblPostType.TabIndex = 26
        Me.lblPostType.Text = "Label9"
        Me.lblPostType.Visible = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(534, 4)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(20, 26)
        Me.Button3.TabIndex = 25
        Me.Button3.Text = "X"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'lblVoucherType
        '
        Me.lblVoucherType.AutoSize = True
        Me.lblVoucherType.BackColor = System.Drawing.Color.Transparent
        Me.lblVoucherType.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVoucherType.Location = New System.Drawing.Point(6, 42)
        Me.lblVoucherType.Name = "lblVoucherType"
        Me.lblVoucherType.Size = New System.Drawing.Size(84, 13)
        Me.lblVoucherType.TabIndex = 24
        Me.lblVoucherType.Text = "Voucher Type"
        '
        'lblPartyName
        '
        Me.lblPartyName.AutoSize = True
        Me.lblPartyName.BackColor = System.Drawing.Color.Transparent
        Me.lblPartyName.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPartyName.Location = New System.Drawing.Point(4, 22)
        Me.lblPartyName.Name = "lblPartyName"
        Me.lblPartyName.Size = New System.Drawing.Size(85, 14)
        Me.lblPartyName.TabIndex = 23
        Me.lblPartyName.Text = "Party Name"
        '
        'lblVDate
        '
        Me.lblVDate.AutoSize = True
        Me.lblVDate.BackColor = System.Drawing.Color.Transparent
        Me.lblVDate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVDate.Location = New System.Drawing.Point(440, 43)
        Me.lblVDate.Name = "lblVDate"
        Me.lblVDate.Size = New System.Drawing.Size(34, 13)
        Me.lblVDate.TabIndex = 22
        Me.lblVDate.Text = "Date"
        Me.lblVDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblVDate.Visible = False
        '
        'Panel17
        '
        Me.Panel17.BackColor = System.Drawing.Color.Transparent
        Me.Panel17.Controls.Add(Me.chkAsk)
        Me.Panel17.Controls.Add(Me.cmbBank)
        Me.Panel17.Controls.Add(Me.lblBank)
        Me.Panel17.Controls.Add(Me.lblNarration)
        Me.Panel17.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel17.Location = New System.Drawing.Point(5, 199)
        Me.Panel17.Name = "Panel17"
        Me.Panel17.Size = New System.Drawing.Size(559, 58)
        Me.Panel17.TabIndex = 25
        '
        'chkAsk
        '
        Me.chkAsk.AutoSize = True
        Me.chkAsk.BackColor = System.Drawing.Color.Transparent
        Me.chkAsk.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAsk.Location = New System.Drawing.Point(182, 33)
        Me.chkAsk.Name = "chkAsk"
        Me.chkAsk.Size = New System.Drawing.Size(378, 17)
        Me.chkAsk.TabIndex = 24
        Me.chkAsk.Text = "&Don’t ask again for this party from next transaction onwards?"
        Me.chkAsk.UseVisualStyleBackColor = False
        '
        'cmbBank
        '
        Me.cmbBank.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbBank.FormattingEnabled = True
        Me.cmbBank.Location = New System.Drawing.Point(166, 8)
        Me.cmbBank.Name = "cmbBank"
        Me.cmbBank.Size = New System.Drawing.Size(291, 21)
        Me.cmbBank.TabIndex = 23
        '
        'lblBank
        '
        Me.lblBank.AutoSize = True
        Me.lblBank.BackColor = System.Drawing.Color.Transparent
        Me.lblBank.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBank.Location = New System.Drawing.Point(15, 11)
        Me.lblBank.Name = "lblBank"
        Me.lblBank.Size = New System.Drawing.Size(129, 13)
        Me.lblBank.TabIndex = 22
        Me.lblBank.Text = "Select Bank for Debit"
        '
        'lblNarration
        '
        Me.lblNarration.AutoSize = True
        Me.lblNarration.BackColor = System.Drawing.Color.Transparent
        Me.lblNarration.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNarration.Location = New System.Drawing.Point(4, 37)
        Me.lblNarration.Name = "lblNarration"
        Me.lblNarration.Size = New System.Drawing.Size(60, 13)
        Me.lblNarration.TabIndex = 21
        Me.lblNarration.Text = "Narration"
        '
        'Panel15
        '
        Me.Panel15.BackColor = System.Drawing.Color.Transparent
        Me.Panel15.Controls.Add(Me.txtNarration)
        Me.Panel15.Controls.Add(Me.txtVDelete)
        Me.Panel15.Controls.Add(Me.txtPostLater)
        Me.Panel15.Controls.Add(Me.BtPostVoucher)
        Me.Panel15.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel15.Location = New System.Drawing.Point(5, 257)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Padding = New System.Windows.Forms.Padding(3)
        Me.Panel15.Size = New System.Drawing.Size(559, 60)
        Me.Panel15.TabIndex = 24
        '
        'txtNarration
        '
        Me.txtNarration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNarration.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNarration.Location = New System.Drawing.Point(3, 3)
        Me.txtNarration.Multiline = True
        Me.txtNarration.Name = "txtNarration"
        Me.txtNarration.Size = New System.Drawing.Size(335, 54)
        Me.txtNarration.TabIndex = 23
        '
        'txtVDelete
        '
        Me.txtVDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.txtVDelete.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVDelete.Location = New System.Drawing.Point(338, 3)
        Me.txtVDelete.Name = "txtVDelete"
        Me.txtVDelete.Size = New System.Drawing.Size(63, 54)
        Me.txtVDelete.TabIndex = 26
        Me.txtVDelete.Text = "S&kip"
        Me.txtVDelete.UseVisualStyleBackColor = True
        '
        'txtPostLater
        '
        Me.txtPostLater.Dock = System.Windows.Forms.DockStyle.Right
        Me.txtPostLater.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPostLater.Location = New System.Drawing.Point(401, 3)
        Me.txtPostLater.Name = "txtPostLater"
        Me.txtPostLater.Size = New System.Drawing.Size(78, 54)
        Me.txtPostLater.TabIndex = 25
        Me.txtPostLater.Text = "Send &Later"
        Me.txtPostLater.UseVisualStyleBackColor = True
        '
        'BtPostVoucher
        '
        Me.BtPostVoucher.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtPostVoucher.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtPostVoucher.Location = New System.Drawing.Point(479, 3)
        Me.BtPostVoucher.Name = "BtPostVoucher"
        Me.BtPostVoucher.Size = New System.Drawing.Size(77, 54)
        Me.BtPostVoucher.TabIndex = 24
        Me.BtPostVoucher.Text = "&Send Now"
        Me.BtPostVoucher.UseVisualStyleBackColor = True
        '
        'lblmasterid
        '
        Me.lblmasterid.AutoSize = True
        Me.lblmasterid.Location = New System.Drawing.Point(230, 91)
        Me.lblmasterid.Name = "lblmasterid"
        Me.lblmasterid.Size = New System.Drawing.Size(46, 13)
        Me.lblmasterid.TabIndex = 23
        Me.lblmasterid.Text = "masterid"
        Me.lblmasterid.Visible = False
        '
        'GUID
        '
        Me.GUID.AutoSize = True
        Me.GUID.Location = New System.Drawing.Point(206, 50)
        Me.GUID.Name = "GUID"
        Me.GUID.Size = New System.Drawing.Size(0, 13)
        Me.GUID.TabIndex = 16
        Me.GUID.Visible = False
        '
        'pnlSales
        '
        Me.pnlSales.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSales.Controls.Add(Me.Panel12)
        Me.pnlSales.Controls.Add(Me.Panel13)
        Me.pnlSales.Controls.Add(Me.Panel10)
        Me.pnlSales.Controls.Add(Me.lblmasteridsales)
        Me.pnlSales.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlSales.Location = New System.Drawing.Point(116, 91)
        Me.pnlSales.Name = "pnlSales"
        Me.pnlSales.Size = New System.Drawing.Size(720, 411)
        Me.pnlSales.TabIndex = 41
        Me.pnlSales.Visible = False
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.lvZedSaleFinalQty)
        Me.Panel12.Controls.Add(Me.LvVoucherDetailSales)
        Me.Panel12.Controls.Add(Me.LvZedSalesOutbox)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel12.Location = New System.Drawing.Point(0, 64)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(718, 251)
        Me.Panel12.TabIndex = 47
        '
        'lvZedSaleFinalQty
        '
        Me.lvZedSaleFinalQty.FormattingEnabled = True
        Me.lvZedSaleFinalQty.Location = New System.Drawing.Point(8, 8)
        Me.lvZedSaleFinalQty.Name = "lvZedSaleFinalQty"
        Me.lvZedSaleFinalQty.Size = New System.Drawing.Size(241, 95)
        Me.lvZedSaleFinalQty.TabIndex = 43
        Me.lvZedSaleFinalQty.Visible = False
        '
        'LvVoucherDetailSales
        '
        Me.LvVoucherDetailSales.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvVoucherDetailSales.FullRowSelect = True
        Me.LvVoucherDetailSales.GridLines = True
        Me.LvVoucherDetailSales.Location = New System.Drawing.Point(0, 0)
        Me.LvVoucherDetailSales.Name = "LvVoucherDetailSales"
        Me.LvVoucherDetailSales.Size = New System.Drawing.Size(718, 147)
        Me.LvVoucherDetailSales.TabIndex = 41
        Me.LvVoucherDetailSales.UseCompatibleStateImageBehavior = False
        '
        'LvZedSalesOutbox
        '
        Me.LvZedSalesOutbox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LvZedSalesOutbox.FullRowSelect = True
        Me.LvZedSalesOutbox.GridLines = True
        Me.LvZedSalesOutbox.Location = New System.Drawing.Point(0, 147)
        Me.LvZedSalesOutbox.Name = "LvZedSalesOutbox"
        Me.LvZedSalesOutbox.Size = New System.Drawing.Size(718, 104)
        Me.LvZedSalesOutbox.TabIndex = 42
        Me.LvZedSalesOutbox.UseCompatibleStateImageBehavior = False
        Me.LvZedSalesOutbox.Visible = False
        '
        'Panel13
        '
        Me.Panel13.Controls.Add(Me.ChkMatchQtyZed)
        Me.Panel13.Controls.Add(Me.Button30)
        Me.Panel13.Controls.Add(Me.BtPostVoucherSales)
        Me.Panel13.Controls.Add(Me.ChkZedSalesPost)
        Me.Panel13.Controls.Add(Me.lblNetAmount)
        Me.Panel13.Controls.Add(Me.txtVDeleteSales)
        Me.Panel13.Controls.Add(Me.chkAskSales)
        Me.Panel13.Controls.Add(Me.txtPostLaterSales)
        Me.Panel13.Controls.Add(Me.Label12)
        Me.Panel13.Controls.Add(Me.txtNarrationSales)
        Me.Panel13.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel13.Location = New System.Drawing.Point(0, 315)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(718, 94)
        Me.Panel13.TabIndex = 48
        '
        'ChkMatchQtyZed
        '
        Me.ChkMatchQtyZed.AutoSize = True
        Me.ChkMatchQtyZed.BackColor = System.Drawing.Color.Transparent
        Me.ChkMatchQtyZed.Location = New System.Drawing.Point(400, 28)
        Me.ChkMatchQtyZed.Name = "ChkMatchQtyZed"
        Me.ChkMatchQtyZed.Size = New System.Drawing.Size(220, 17)
        Me.ChkMatchQtyZed.TabIndex = 51
        Me.ChkMatchQtyZed.Text = "Match Quantity for Zed Sales Post"
        Me.ChkMatchQtyZed.UseVisualStyleBackColor = False
        Me.ChkMatchQtyZed.Visible = False
        '
        'Button30
        '
        Me.Button30.Location = New System.Drawing.Point(10, 3)
        Me.Button30.Name = "Button30"
        Me.Button30.Size = New System.Drawing.Size(114, 25)
        Me.Button30.TabIndex = 50
        Me.Button30.Text = "View Summary"
        Me.Button30.UseVisualStyleBackColor = True
        '
        'BtPostVoucherSales
        '
        Me.BtPostVoucherSales.Location = New System.Drawing.Point(445, 50)
        Me.BtPostVoucherSales.Name = "BtPostVoucherSales"
        Me.BtPostVoucherSales.Size = New System.Drawing.Size(87, 38)
        Me.BtPostVoucherSales.TabIndex = 44
        Me.BtPostVoucherSales.Text = "&Send Now"
        Me.BtPostVoucherSales.UseVisualStyleBackColor = True
        '
        'ChkZedSalesPost
        '
        Me.ChkZedSalesPost.AutoSize = True
        Me.ChkZedSalesPost.BackColor = System.Drawing.Color.Transparent
        Me.ChkZedSalesPost.Location = New System.Drawing.Point(244, 27)
        Me.ChkZedSalesPost.Name = "ChkZedSalesPost"
        Me.ChkZedSalesPost.Size = New System.Drawing.Size(127, 17)
        Me.ChkZedSalesPost.TabIndex = 49
        Me.ChkZedSalesPost.Text = "Post In Zed Sales"
        Me.ChkZedSalesPost.UseVisualStyleBackColor = False
        Me.ChkZedSalesPost.Visible = False
        '
        'lblNetAmount
        '
        Me.lblNetAmount.AutoSize = True
        Me.lblNetAmount.BackColor = System.Drawing.Color.Transparent
        Me.lblNetAmount.Location = New System.Drawing.Point(144, 8)
        Me.lblNetAmount.Name = "lblNetAmount"
        Me.lblNetAmount.Size = New System.Drawing.Size(78, 13)
        Me.lblNetAmount.TabIndex = 48
        Me.lblNetAmount.Text = "TotalAmount"
        Me.lblNetAmount.Visible = False
        '
        'txtVDeleteSales
        '
        Me.txtVDeleteSales.Location = New System.Drawing.Point(364, 50)
        Me.txtVDeleteSales.Name = "txtVDeleteSales"
        Me.txtVDeleteSales.Size = New System.Drawing.Size(75, 38)
        Me.txtVDeleteSales.TabIndex = 47
        Me.txtVDeleteSales.Text = "S&kip"
        Me.txtVDeleteSales.UseVisualStyleBackColor = True
        '
        'chkAskSales
        '
        Me.chkAskSales.AutoSize = True
        Me.chkAskSales.BackColor = System.Drawing.Color.Transparent
        Me.chkAskSales.Location = New System.Drawing.Point(244, 7)
        Me.chkAskSales.Name = "chkAskSales"
        Me.chkAskSales.Size = New System.Drawing.Size(378, 17)
        Me.chkAskSales.TabIndex = 46
        Me.chkAskSales.Text = "&Don’t ask again for this party from next transaction onwards?"
        Me.chkAskSales.UseVisualStyleBackColor = False
        '
        'txtPostLaterSales
        '
        Me.txtPostLaterSales.Location = New System.Drawing.Point(537, 50)
        Me.txtPostLaterSales.Name = "txtPostLaterSales"
        Me.txtPostLaterSales.Size = New System.Drawing.Size(80, 38)
        Me.txtPostLaterSales.TabIndex = 45
        Me.txtPostLaterSales.Text = "Send &Later"
        Me.txtPostLaterSales.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(8, 31)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 13)
        Me.Label12.TabIndex = 43
        Me.Label12.Text = "Narration"
        '
        'txtNarrationSales
        '
        Me.txtNarrationSales.Location = New System.Drawing.Point(11, 50)
        Me.txtNarrationSales.Multiline = True
        Me.txtNarrationSales.Name = "txtNarrationSales"
        Me.txtNarrationSales.Size = New System.Drawing.Size(347, 38)
        Me.txtNarrationSales.TabIndex = 42
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.Label45)
        Me.Panel10.Controls.Add(Me.txtVoucherNumberSalesOutbox)
        Me.Panel10.Controls.Add(Me.Panel14)
        Me.Panel10.Controls.Add(Me.lblZedSalePartyName)
        Me.Panel10.Controls.Add(Me.lblVoucherNumberSalesOutbox)
        Me.Panel10.Controls.Add(Me.lblZedSaleToCode)
        Me.Panel10.Controls.Add(Me.txtZedSaleToCode)
        Me.Panel10.Controls.Add(Me.lblItemDescSalesOutbox)
        Me.Panel10.Controls.Add(Me.lblGodownNameSalesOutbox)
        Me.Panel10.Controls.Add(Me.lblBatchNameSalesOutbox)
        Me.Panel10.Controls.Add(Me.lblItemAmountSalesOutbox)
        Me.Panel10.Controls.Add(Me.lblTaxParentOutbox)
        Me.Panel10.Controls.Add(Me.lblTaxAmountOutbox)
        Me.Panel10.Controls.Add(Me.lblTaxRateOutbox)
        Me.Panel10.Controls.Add(Me.lblTaxNameOutBox)
        Me.Panel10.Controls.Add(Me.lblUnitOutbox)
        Me.Panel10.Controls.Add(Me.lblRateOutbox)
        Me.Panel10.Controls.Add(Me.lblQtyOutbox)
        Me.Panel10.Controls.Add(Me.lblItemOutbox)
        Me.Panel10.Controls.Add(Me.txtVDateSales)
        Me.Panel10.Controls.Add(Me.GUIDSales)
        Me.Panel10.Controls.Add(Me.lblPostTypeSales)
        Me.Panel10.Controls.Add(Me.lblVoucherTypeSales)
        Me.Panel10.Controls.Add(Me.lblPartyNameSales)
        Me.Panel10.Controls.Add(Me.lblVDateSales)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel10.Location = New System.Drawing.Point(0, 0)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(718, 64)
        Me.Panel10.TabIndex = 46
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.BackColor = System.Drawing.Color.Transparent
        Me.Label45.Location = New System.Drawing.Point(175, 42)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(115, 13)
        Me.Label45.TabIndex = 71
        Me.Label45.Text = "Voucher Number : "
        '
        'txtVoucherNumberSalesOutbox
        '
        Me.txtVoucherNumberSalesOutbox.Location = New System.Drawing.Point(392, 39)
        Me.txtVoucherNumberSalesOutbox.Name = "txtVoucherNumberSalesOutbox"
        Me.txtVoucherNumberSalesOutbox.Size = New System.Drawing.Size(100, 21)
        Me.txtVoucherNumberSalesOutbox.TabIndex = 70
        '
        'Panel14
        '
        Me.Panel14.Controls.Add(Me.Button25)
        Me.Panel14.Controls.Add(Me.Button6)
        Me.Panel14.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel14.Location = New System.Drawing.Point(623, 0)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(95, 64)
        Me.Panel14.TabIndex = 70
        '
        'Button25
        '
        Me.Button25.Location = New System.Drawing.Point(2, 5)
        Me.Button25.Name = "Button25"
        Me.Button25.Size = New System.Drawing.Size(68, 23)
        Me.Button25.TabIndex = 69
        Me.Button25.Text = "Maximize"
        Me.Button25.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(73, 5)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(20, 23)
        Me.Button6.TabIndex = 49
        Me.Button6.Text = "X"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'lblZedSalePartyName
        '
        Me.lblZedSalePartyName.AutoSize = True
        Me.lblZedSalePartyName.BackColor = System.Drawing.Color.Transparent
        Me.lblZedSalePartyName.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZedSalePartyName.ForeColor = System.Drawing.Color.OliveDrab
        Me.lblZedSalePartyName.Location = New System.Drawing.Point(17, 30)
        Me.lblZedSalePartyName.Name = "lblZedSalePartyName"
        Me.lblZedSalePartyName.Size = New System.Drawing.Size(85, 14)
        Me.lblZedSalePartyName.TabIndex = 68
        Me.lblZedSalePartyName.Text = "Party Name"
        Me.lblZedSalePartyName.Visible = False
        '
        'lblVoucherNumberSalesOutbox
        '
        Me.lblVoucherNumberSalesOutbox.AutoSize = True
        Me.lblVoucherNumberSalesOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblVoucherNumberSalesOutbox.Location = New System.Drawing.Point(289, 42)
        Me.lblVoucherNumberSalesOutbox.Name = "lblVoucherNumberSalesOutbox"
        Me.lblVoucherNumberSalesOutbox.Size = New System.Drawing.Size(98, 13)
        Me.lblVoucherNumberSalesOutbox.TabIndex = 67
        Me.lblVoucherNumberSalesOutbox.Text = "VoucherNumber"
        '
        'lblZedSaleToCode
        '
        Me.lblZedSaleToCode.AutoSize = True
        Me.lblZedSaleToCode.BackColor = System.Drawing.Color.Transparent
        Me.lblZedSaleToCode.Location = New System.Drawing.Point(246, 15)
        Me.lblZedSaleToCode.Name = "lblZedSaleToCode"
        Me.lblZedSaleToCode.Size = New System.Drawing.Size(139, 13)
        Me.lblZedSaleToCode.TabIndex = 66
        Me.lblZedSaleToCode.Text = "Party Zed Sale Code : "
        Me.lblZedSaleToCode.Visible = False
        '
        'txtZedSaleToCode
        '
        Me.txtZedSaleToCode.Location = New System.Drawing.Point(391, 11)
        Me.txtZedSaleToCode.Name = "txtZedSaleToCode"
        Me.txtZedSaleToCode.Size = New System.Drawing.Size(100, 21)
        Me.txtZedSaleToCode.TabIndex = 65
        Me.txtZedSaleToCode.Visible = False
        '
        'lblItemDescSalesOutbox
        '
        Me.lblItemDescSalesOutbox.AutoSize = True
        Me.lblItemDescSalesOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblItemDescSalesOutbox.Location = New System.Drawing.Point(187, 39)
        Me.lblItemDescSalesOutbox.Name = "lblItemDescSalesOutbox"
        Me.lblItemDescSalesOutbox.Size = New System.Drawing.Size(62, 13)
        Me.lblItemDescSalesOutbox.TabIndex = 64
        Me.lblItemDescSalesOutbox.Text = "ItemDesc"
        Me.lblItemDescSalesOutbox.Visible = False
        '
        'lblGodownNameSalesOutbox
        '
        Me.lblGodownNameSalesOutbox.AutoSize = True
        Me.lblGodownNameSalesOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblGodownNameSalesOutbox.Location = New System.Drawing.Point(186, 18)
        Me.lblGodownNameSalesOutbox.Name = "lblGodownNameSalesOutbox"
        Me.lblGodownNameSalesOutbox.Size = New System.Drawing.Size(86, 13)
        Me.lblGodownNameSalesOutbox.TabIndex = 63
        Me.lblGodownNameSalesOutbox.Text = "GodownName"
        Me.lblGodownNameSalesOutbox.Visible = False
        '
        'lblBatchNameSalesOutbox
        '
        Me.lblBatchNameSalesOutbox.AutoSize = True
        Me.lblBatchNameSalesOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblBatchNameSalesOutbox.Location = New System.Drawing.Point(114, 16)
        Me.lblBatchNameSalesOutbox.Name = "lblBatchNameSalesOutbox"
        Me.lblBatchNameSalesOutbox.Size = New System.Drawing.Size(72, 13)
        Me.lblBatchNameSalesOutbox.TabIndex = 62
        Me.lblBatchNameSalesOutbox.Text = "BatchName"
        Me.lblBatchNameSalesOutbox.Visible = False
        '
        'lblItemAmountSalesOutbox
        '
        Me.lblItemAmountSalesOutbox.AutoSize = True
        Me.lblItemAmountSalesOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblItemAmountSalesOutbox.Location = New System.Drawing.Point(157, 6)
        Me.lblItemAmountSalesOutbox.Name = "lblItemAmountSalesOutbox"
        Me.lblItemAmountSalesOutbox.Size = New System.Drawing.Size(78, 13)
        Me.lblItemAmountSalesOutbox.TabIndex = 61
        Me.lblItemAmountSalesOutbox.Text = "ItemAmount"
        Me.lblItemAmountSalesOutbox.Visible = False
        '
        'lblTaxParentOutbox
        '
        Me.lblTaxParentOutbox.AutoSize = True
        Me.lblTaxParentOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxParentOutbox.Location = New System.Drawing.Point(290, 24)
        Me.lblTaxParentOutbox.Name = "lblTaxParentOutbox"
        Me.lblTaxParentOutbox.Size = New System.Drawing.Size(60, 13)
        Me.lblTaxParentOutbox.TabIndex = 60
        Me.lblTaxParentOutbox.Text = "TaxName"
        Me.lblTaxParentOutbox.Visible = False
        '
        'lblTaxAmountOutbox
        '
        Me.lblTaxAmountOutbox.AutoSize = True
        Me.lblTaxAmountOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxAmountOutbox.Location = New System.Drawing.Point(365, 22)
        Me.lblTaxAmountOutbox.Name = "lblTaxAmountOutbox"
        Me.lblTaxAmountOutbox.Size = New System.Drawing.Size(71, 13)
        Me.lblTaxAmountOutbox.TabIndex = 59
        Me.lblTaxAmountOutbox.Text = "TaxAmount"
        Me.lblTaxAmountOutbox.Visible = False
        '
        'lblTaxRateOutbox
        '
        Me.lblTaxRateOutbox.AutoSize = True
        Me.lblTaxRateOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxRateOutbox.Location = New System.Drawing.Point(488, 8)
        Me.lblTaxRateOutbox.Name = "lblTaxRateOutbox"
        Me.lblTaxRateOutbox.Size = New System.Drawing.Size(53, 13)
        Me.lblTaxRateOutbox.TabIndex = 58
        Me.lblTaxRateOutbox.Text = "TaxRate"
        Me.lblTaxRateOutbox.Visible = False
        '
        'lblTaxNameOutBox
        '
        Me.lblTaxNameOutBox.AutoSize = True
        Me.lblTaxNameOutBox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxNameOutBox.Location = New System.Drawing.Point(416, 8)
        Me.lblTaxNameOutBox.Name = "lblTaxNameOutBox"
        Me.lblTaxNameOutBox.Size = New System.Drawing.Size(60, 13)
        Me.lblTaxNameOutBox.TabIndex = 57
        Me.lblTaxNameOutBox.Text = "TaxName"
        Me.lblTaxNameOutBox.Visible = False
        '
        'lblUnitOutbox
        '
        Me.lblUnitOutbox.AutoSize = True
        Me.lblUnitOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblUnitOutbox.Location = New System.Drawing.Point(354, 6)
        Me.lblUnitOutbox.Name = "lblUnitOutbox"
        Me.lblUnitOutbox.Size = New System.Drawing.Size(29, 13)
        Me.lblUnitOutbox.TabIndex = 56
        Me.lblUnitOutbox.Text = "Unit"
        Me.lblUnitOutbox.Visible = False
        '
        'lblRateOutbox
        '
        Me.lblRateOutbox.AutoSize = True
        Me.lblRateOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblRateOutbox.Location = New System.Drawing.Point(289, 6)
        Me.lblRateOutbox.Name = "lblRateOutbox"
        Me.lblRateOutbox.Size = New System.Drawing.Size(33, 13)
        Me.lblRateOutbox.TabIndex = 55
        Me.lblRateOutbox.Text = "Rate"
        Me.lblRateOutbox.Visible = False
        '
        'lblQtyOutbox
        '
        Me.lblQtyOutbox.AutoSize = True
        Me.lblQtyOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblQtyOutbox.Location = New System.Drawing.Point(203, 5)
        Me.lblQtyOutbox.Name = "lblQtyOutbox"
        Me.lblQtyOutbox.Size = New System.Drawing.Size(27, 13)
        Me.lblQtyOutbox.TabIndex = 54
        Me.lblQtyOutbox.Text = "Qty"
        Me.lblQtyOutbox.Visible = False
        '
        'lblItemOutbox
        '
        Me.lblItemOutbox.AutoSize = True
        Me.lblItemOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblItemOutbox.Location = New System.Drawing.Point(114, 5)
        Me.lblItemOutbox.Name = "lblItemOutbox"
        Me.lblItemOutbox.Size = New System.Drawing.Size(34, 13)
        Me.lblItemOutbox.TabIndex = 53
        Me.lblItemOutbox.Text = "Item"
        Me.lblItemOutbox.Visible = False
        '
        'txtVDateSales
        '
        Me.txtVDateSales.Location = New System.Drawing.Point(538, 39)
        Me.txtVDateSales.Mask = "00-00-0000"
        Me.txtVDateSales.Name = "txtVDateSales"
        Me.txtVDateSales.Size = New System.Drawing.Size(73, 21)
        Me.txtVDateSales.TabIndex = 52
        '
        'GUIDSales
        '
        Me.GUIDSales.AutoSize = True
        Me.GUIDSales.Location = New System.Drawing.Point(201, 46)
        Me.GUIDSales.Name = "GUIDSales"
        Me.GUIDSales.Size = New System.Drawing.Size(0, 13)
        Me.GUIDSales.TabIndex = 51
        Me.GUIDSales.Visible = False
        '
        'lblPostTypeSales
        '
        Me.lblPostTypeSales.AutoSize = True
        Me.lblPostTypeSales.BackColor = System.Drawing.Color.Transparent
        Me.lblPostTypeSales.Location = New System.Drawing.Point(0, 1)
        Me.lblPostTypeSales.Name = "lblPostTypeSales"
        Me.lblPostTypeSales.Size = New System.Drawing.Size(44, 13)
        Me.lblPostTypeSales.TabIndex = 50
        Me.lblPostTypeSales.Text = "Label9"
        Me.lblPostTypeSales.Visible = False
        '
        'lblVoucherTypeSales
        '
        Me.lblVoucherTypeSales.AutoSize = True
        Me.lblVoucherTypeSales.BackColor = System.Drawing.Color.Transparent
        Me.lblVoucherTypeSales.Location = New System.Drawing.Point(19, 46)
        Me.lblVoucherTypeSales.Name = "lblVoucherTypeSales"
        Me.lblVoucherTypeSales.Size = New System.Drawing.Size(84, 13)
        Me.lblVoucherTypeSales.TabIndex = 48
        Me.lblVoucherTypeSales.Text = "Voucher Type"
        '
        'lblPartyNameSales
        '
        Me.lblPartyNameSales.AutoSize = True
        Me.lblPartyNameSales.BackColor = System.Drawing.Color.Transparent
        Me.lblPartyNameSales.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPartyNameSales.Location = New System.Drawing.Point(17, 13)
        Me.lblPartyNameSales.Name = "lblPartyNameSales"
        Me.lblPartyNameSales.Size = New System.Drawing.Size(85, 14)
        Me.lblPartyNameSales.TabIndex = 47
        Me.lblPartyNameSales.Text = "Party Name"
        '
        'lblVDateSales
        '
        Me.lblVDateSales.AutoSize = True
        Me.lblVDateSales.BackColor = System.Drawing.Color.Transparent
        Me.lblVDateSales.Location = New System.Drawing.Point(502, 43)
        Me.lblVDateSales.Name = "lblVDateSales"
        Me.lblVDateSales.Size = New System.Drawing.Size(34, 13)
        Me.lblVDateSales.TabIndex = 46
        Me.lblVDateSales.Text = "Date"
        Me.lblVDateSales.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblmasteridsales
        '
        Me.lblmasteridsales.AutoSize = True
        Me.lblmasteridsales.Location = New System.Drawing.Point(225, 86)
        Me.lblmasteridsales.Name = "lblmasteridsales"
        Me.lblmasteridsales.Size = New System.Drawing.Size(57, 13)
        Me.lblmasteridsales.TabIndex = 23
        Me.lblmasteridsales.Text = "masterid"
        Me.lblmasteridsales.Visible = False
        '
        'pnlSalesInbox
        '
        Me.pnlSalesInbox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSalesInbox.Controls.Add(Me.Panel21)
        Me.pnlSalesInbox.Controls.Add(Me.Panel20)
        Me.pnlSalesInbox.Controls.Add(Me.Panel19)
        Me.pnlSalesInbox.Controls.Add(Me.lblmasteridsalesInbox)
        Me.pnlSalesInbox.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlSalesInbox.Location = New System.Drawing.Point(151, 66)
        Me.pnlSalesInbox.Name = "pnlSalesInbox"
        Me.pnlSalesInbox.Size = New System.Drawing.Size(667, 441)
        Me.pnlSalesInbox.TabIndex = 43
        Me.pnlSalesInbox.Visible = False
        '
        'Panel21
        '
        Me.Panel21.Controls.Add(Me.LvVoucherDetailSalesInbox)
        Me.Panel21.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel21.Location = New System.Drawing.Point(0, 70)
        Me.Panel21.Name = "Panel21"
        Me.Panel21.Size = New System.Drawing.Size(665, 254)
        Me.Panel21.TabIndex = 49
        '
        'LvVoucherDetailSalesInbox
        '
        Me.LvVoucherDetailSalesInbox.AutoSize = True
        Me.LvVoucherDetailSalesInbox.CheckedImage = CType(resources.GetObject("LvVoucherDetailSalesInbox.CheckedImage"), System.Drawing.Bitmap)
        Me.LvVoucherDetailSalesInbox.Cols = 7
        Me.LvVoucherDetailSalesInbox.DefaultFont = New System.Drawing.Font("Verdana", 8.25!)
        Me.LvVoucherDetailSalesInbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvVoucherDetailSalesInbox.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LvVoucherDetailSalesInbox.GridLiness = True
        Me.LvVoucherDetailSalesInbox.Location = New System.Drawing.Point(0, 0)
        Me.LvVoucherDetailSalesInbox.MultiSelect = False
        Me.LvVoucherDetailSalesInbox.Name = "LvVoucherDetailSalesInbox"
        Me.LvVoucherDetailSalesInbox.Size = New System.Drawing.Size(665, 254)
        Me.LvVoucherDetailSalesInbox.TabIndex = 33
        Me.LvVoucherDetailSalesInbox.UncheckedImage = CType(resources.GetObject("LvVoucherDetailSalesInbox.UncheckedImage"), System.Drawing.Bitmap)
        '
        'Panel20
        '
        Me.Panel20.Controls.Add(Me.ChkBatchToItemDesc)
        Me.Panel20.Controls.Add(Me.ChkItemDescConvertBatch)
        Me.Panel20.Controls.Add(Me.lblNetAmountInbox)
    End Sub

End Class
