Partial Class FrmTally
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTally))
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPwd = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtIpAdd = New System.Windows.Forms.TextBox
        Me.pnlBorder = New System.Windows.Forms.Panel
        Me.lblPostFromDate = New System.Windows.Forms.Label
        Me.lblBooksFromDate = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tbNotification = New System.Windows.Forms.TabPage
        Me.LvNotification = New System.Windows.Forms.ListView
        Me.tbLedgerDetail = New System.Windows.Forms.TabPage
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.Button7 = New System.Windows.Forms.Button
        Me.Label21 = New System.Windows.Forms.Label
        Me.tbPending = New System.Windows.Forms.TabPage
        Me.ListView2 = New System.Windows.Forms.ListView
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.ChkStopPaymentVoucher = New System.Windows.Forms.CheckBox
        Me.tbSalesOutbox = New System.Windows.Forms.TabPage
        Me.LvSalesOutBox = New System.Windows.Forms.ListView
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.chkStopSalesVoucher = New System.Windows.Forms.CheckBox
        Me.tbSent = New System.Windows.Forms.TabPage
        Me.LvVoucherOutbox = New System.Windows.Forms.ListView
        Me.tbInbox = New System.Windows.Forms.TabPage
        Me.LvVoucherInbox = New System.Windows.Forms.ListView
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.Label20 = New System.Windows.Forms.Label
        Me.tbMessage = New System.Windows.Forms.TabPage
        Me.pnlInboxMessage = New System.Windows.Forms.Panel
        Me.txtInboxMessage = New System.Windows.Forms.RichTextBox
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.lblSendToParty = New System.Windows.Forms.Label
        Me.pnlSendMessage = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.txtOutboxMessage = New System.Windows.Forms.RichTextBox
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Button8 = New System.Windows.Forms.Button
        Me.btSendMessage = New System.Windows.Forms.Button
        Me.pnlFriendList = New System.Windows.Forms.Panel
        Me.LvFriendListMessage = New System.Windows.Forms.ListView
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CmbCompany = New System.Windows.Forms.ComboBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.btVerify = New System.Windows.Forms.Button
        Me.txtAccID = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Button14 = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblConnectionState = New System.Windows.Forms.Label
        Me.lblCmpName = New System.Windows.Forms.Label
        Me.cmbStatus = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.Button5 = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.pnlFooter = New System.Windows.Forms.Panel
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.pnlVoucher = New System.Windows.Forms.Panel
        Me.LvVoucherDetail = New System.Windows.Forms.ListView
        Me.lblmasterid = New System.Windows.Forms.Label
        Me.txtVDelete = New System.Windows.Forms.Button
        Me.txtVdate = New System.Windows.Forms.MaskedTextBox
        Me.chkAsk = New System.Windows.Forms.CheckBox
        Me.cmbBank = New System.Windows.Forms.ComboBox
        Me.lblBank = New System.Windows.Forms.Label
        Me.GUID = New System.Windows.Forms.Label
        Me.lblPostType = New System.Windows.Forms.Label
        Me.Button3 = New System.Windows.Forms.Button
        Me.txtPostLater = New System.Windows.Forms.Button
        Me.BtPostVoucher = New System.Windows.Forms.Button
        Me.lblNarration = New System.Windows.Forms.Label
        Me.txtNarration = New System.Windows.Forms.TextBox
        Me.lblVoucherType = New System.Windows.Forms.Label
        Me.lblPartyName = New System.Windows.Forms.Label
        Me.lblVDate = New System.Windows.Forms.Label
        Me.pnlSales = New System.Windows.Forms.Panel
        Me.lblGodownNameSalesOutbox = New System.Windows.Forms.Label
        Me.lblBatchNameSalesOutbox = New System.Windows.Forms.Label
        Me.lblItemAmountSalesOutbox = New System.Windows.Forms.Label
        Me.lblTaxParentOutbox = New System.Windows.Forms.Label
        Me.lblNetAmount = New System.Windows.Forms.Label
        Me.lblTaxAmountOutbox = New System.Windows.Forms.Label
        Me.lblTaxRateOutbox = New System.Windows.Forms.Label
        Me.lblTaxNameOutBox = New System.Windows.Forms.Label
        Me.lblUnitOutbox = New System.Windows.Forms.Label
        Me.lblRateOutbox = New System.Windows.Forms.Label
        Me.lblQtyOutbox = New System.Windows.Forms.Label
        Me.lblItemOutbox = New System.Windows.Forms.Label
        Me.LvVoucherDetailSales = New System.Windows.Forms.ListView
        Me.lblmasteridsales = New System.Windows.Forms.Label
        Me.txtVDeleteSales = New System.Windows.Forms.Button
        Me.txtVDateSales = New System.Windows.Forms.MaskedTextBox
        Me.chkAskSales = New System.Windows.Forms.CheckBox
        Me.GUIDSales = New System.Windows.Forms.Label
        Me.lblPostTypeSales = New System.Windows.Forms.Label
        Me.Button6 = New System.Windows.Forms.Button
        Me.txtPostLaterSales = New System.Windows.Forms.Button
        Me.BtPostVoucherSales = New System.Windows.Forms.Button
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtNarrationSales = New System.Windows.Forms.TextBox
        Me.lblVoucherTypeSales = New System.Windows.Forms.Label
        Me.lblPartyNameSales = New System.Windows.Forms.Label
        Me.lblVDateSales = New System.Windows.Forms.Label
        Me.pnlSalesInbox = New System.Windows.Forms.Panel
        Me.lblGodownNameSalesInbox = New System.Windows.Forms.Label
        Me.lblBatchNameSalesInbox = New System.Windows.Forms.Label
        Me.lblItemAmountSalesInbox = New System.Windows.Forms.Label
        Me.lblTaxParentInbox = New System.Windows.Forms.Label
        Me.LvVoucherDetailSalesInbox = New FlexCell.Grid
        Me.lblNetAmountInbox = New System.Windows.Forms.Label
        Me.lblTaxAmountInbox = New System.Windows.Forms.Label
        Me.lblTaxRateInbox = New System.Windows.Forms.Label
        Me.lblTaxNameInbox = New System.Windows.Forms.Label
        Me.lblUnitInbox = New System.Windows.Forms.Label
        Me.lblRateInbox = New System.Windows.Forms.Label
        Me.lblQtyInbox = New System.Windows.Forms.Label
        Me.lblItemInbox = New System.Windows.Forms.Label
        Me.lblmasteridsalesInbox = New System.Windows.Forms.Label
        Me.txtVDeleteSalesInbox = New System.Windows.Forms.Button
        Me.txtVDateSalesInbox = New System.Windows.Forms.MaskedTextBox
        Me.chkAskSalesInbox = New System.Windows.Forms.CheckBox
        Me.GUIDSalesInbox = New System.Windows.Forms.Label
        Me.lblPostTypeSalesInbox = New System.Windows.Forms.Label
        Me.Button4 = New System.Windows.Forms.Button
        Me.txtPostLaterSalesInbox = New System.Windows.Forms.Button
        Me.BtPostVoucherSalesInbox = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtNarrationSalesInbox = New System.Windows.Forms.TextBox
        Me.lblVoucherTypeSalesInbox = New System.Windows.Forms.Label
        Me.lblPartyNameSalesInbox = New System.Windows.Forms.Label
        Me.lblVDateSalesInbox = New System.Windows.Forms.Label
        Me.lblAlertMessage = New System.Windows.Forms.Label
        Me.Button9 = New System.Windows.Forms.Button
        Me.Button10 = New System.Windows.Forms.Button
        Me.Button11 = New System.Windows.Forms.Button
        Me.pnlAlert = New System.Windows.Forms.Panel
        Me.lblCompanyName = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.pnlVoucherInbox = New System.Windows.Forms.Panel
        Me.lblmasteridInbox = New System.Windows.Forms.Label
        Me.txtVDeleteInbox = New System.Windows.Forms.Button
        Me.txtVdateInbox = New System.Windows.Forms.MaskedTextBox
        Me.chkAskInbox = New System.Windows.Forms.CheckBox
        Me.cmbBankInbox = New System.Windows.Forms.ComboBox
        Me.lblBankInbox = New System.Windows.Forms.Label
        Me.GUIDInbox = New System.Windows.Forms.Label
        Me.lblPostTypeInbox = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.txtPostLaterInbox = New System.Windows.Forms.Button
        Me.BtPostVoucherInbox = New System.Windows.Forms.Button
        Me.lblNarrationInbox = New System.Windows.Forms.Label
        Me.txtNarrationInbox = New System.Windows.Forms.TextBox
        Me.lblVoucherTypeInbox = New System.Windows.Forms.Label
        Me.LvVoucherDetailInbox = New System.Windows.Forms.ListView
        Me.lblPartyNameInbox = New System.Windows.Forms.Label
        Me.lblVDateInbox = New System.Windows.Forms.Label
        Me.PnlUpdateServer = New System.Windows.Forms.Panel
        Me.Button16 = New System.Windows.Forms.Button
        Me.cmbISDCode = New System.Windows.Forms.ComboBox
        Me.TxtMobileNo = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.Button15 = New System.Windows.Forms.Button
        Me.txtNewPort = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtNewIp = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Button12 = New System.Windows.Forms.Button
        Me.Button13 = New System.Windows.Forms.Button
        Me.btTallyServerUpdate = New System.Windows.Forms.Button
        Me.Label18 = New System.Windows.Forms.Label
        Me.pnlLedgerPeriod = New System.Windows.Forms.Panel
        Me.Button20 = New System.Windows.Forms.Button
        Me.Button17 = New System.Windows.Forms.Button
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.txtToLedgerDate = New System.Windows.Forms.MaskedTextBox
        Me.txtFrmLedgerDate = New System.Windows.Forms.MaskedTextBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.Button18 = New System.Windows.Forms.Button
        Me.Button19 = New System.Windows.Forms.Button
        Me.lblHead = New System.Windows.Forms.Label
        Me.pnlBorder.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tbNotification.SuspendLayout()
        Me.tbLedgerDetail.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.tbPending.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.tbSalesOutbox.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.tbSent.SuspendLayout()
        Me.tbInbox.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.tbMessage.SuspendLayout()
        Me.pnlInboxMessage.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.pnlSendMessage.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.pnlFriendList.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.pnlFooter.SuspendLayout()
        Me.pnlVoucher.SuspendLayout()
        Me.pnlSales.SuspendLayout()
        Me.pnlSalesInbox.SuspendLayout()
        Me.pnlAlert.SuspendLayout()
        Me.pnlVoucherInbox.SuspendLayout()
        Me.PnlUpdateServer.SuspendLayout()
        Me.pnlLedgerPeriod.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(465, 217)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(0, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtPwd
        '
        Me.txtPwd.Location = New System.Drawing.Point(271, 37)
        Me.txtPwd.Name = "txtPwd"
        Me.txtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPwd.Size = New System.Drawing.Size(49, 20)
        Me.txtPwd.TabIndex = 11
        Me.txtPwd.Text = "123456"
        Me.txtPwd.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(216, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(53, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Password"
        Me.Label5.Visible = False
        '
        'txtIpAdd
        '
        Me.txtIpAdd.Location = New System.Drawing.Point(331, 38)
        Me.txtIpAdd.Name = "txtIpAdd"
        Me.txtIpAdd.Size = New System.Drawing.Size(65, 20)
        Me.txtIpAdd.TabIndex = 21
        Me.txtIpAdd.Text = "127.0.01"
        Me.txtIpAdd.Visible = False
        '
        'pnlBorder
        '
        Me.pnlBorder.BackColor = System.Drawing.Color.Transparent
        Me.pnlBorder.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pnlBorder.Controls.Add(Me.lblPostFromDate)
        Me.pnlBorder.Controls.Add(Me.lblBooksFromDate)
        Me.pnlBorder.Controls.Add(Me.Panel2)
        Me.pnlBorder.Controls.Add(Me.Panel1)
        Me.pnlBorder.Controls.Add(Me.pnlFooter)
        Me.pnlBorder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBorder.Location = New System.Drawing.Point(0, 0)
        Me.pnlBorder.Name = "pnlBorder"
        Me.pnlBorder.Size = New System.Drawing.Size(900, 600)
        Me.pnlBorder.TabIndex = 23
        '
        'lblPostFromDate
        '
        Me.lblPostFromDate.AutoSize = True
        Me.lblPostFromDate.Location = New System.Drawing.Point(0, 15)
        Me.lblPostFromDate.Name = "lblPostFromDate"
        Me.lblPostFromDate.Size = New System.Drawing.Size(84, 13)
        Me.lblPostFromDate.TabIndex = 48
        Me.lblPostFromDate.Text = "lblPostFromDate"
        Me.lblPostFromDate.Visible = False
        '
        'lblBooksFromDate
        '
        Me.lblBooksFromDate.AutoSize = True
        Me.lblBooksFromDate.Location = New System.Drawing.Point(0, 0)
        Me.lblBooksFromDate.Name = "lblBooksFromDate"
        Me.lblBooksFromDate.Size = New System.Drawing.Size(93, 13)
        Me.lblBooksFromDate.TabIndex = 47
        Me.lblBooksFromDate.Text = "lblBooksFromDate"
        Me.lblBooksFromDate.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TabControl1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 66)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel2.Size = New System.Drawing.Size(900, 489)
        Me.Panel2.TabIndex = 45
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tbNotification)
        Me.TabControl1.Controls.Add(Me.tbLedgerDetail)
        Me.TabControl1.Controls.Add(Me.tbPending)
        Me.TabControl1.Controls.Add(Me.tbSalesOutbox)
        Me.TabControl1.Controls.Add(Me.tbSent)
        Me.TabControl1.Controls.Add(Me.tbInbox)
        Me.TabControl1.Controls.Add(Me.tbMessage)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(5, 5)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Padding = New System.Drawing.Point(10, 3)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(890, 479)
        Me.TabControl1.TabIndex = 0
        '
        'tbNotification
        '
        Me.tbNotification.Controls.Add(Me.LvNotification)
        Me.tbNotification.Location = New System.Drawing.Point(4, 22)
        Me.tbNotification.Name = "tbNotification"
        Me.tbNotification.Size = New System.Drawing.Size(882, 453)
        Me.tbNotification.TabIndex = 6
        Me.tbNotification.Text = "Notification & Request"
        Me.tbNotification.UseVisualStyleBackColor = True
        '
        'LvNotification
        '
        Me.LvNotification.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LvNotification.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvNotification.FullRowSelect = True
        Me.LvNotification.Location = New System.Drawing.Point(0, 0)
        Me.LvNotification.MultiSelect = False
        Me.LvNotification.Name = "LvNotification"
        Me.LvNotification.Size = New System.Drawing.Size(882, 453)
        Me.LvNotification.TabIndex = 41
        Me.LvNotification.UseCompatibleStateImageBehavior = False
        '
        'tbLedgerDetail
        '
        Me.tbLedgerDetail.Controls.Add(Me.ListView1)
        Me.tbLedgerDetail.Controls.Add(Me.Panel9)
        Me.tbLedgerDetail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbLedgerDetail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tbLedgerDetail.Location = New System.Drawing.Point(4, 22)
        Me.tbLedgerDetail.Margin = New System.Windows.Forms.Padding(0)
        Me.tbLedgerDetail.Name = "tbLedgerDetail"
        Me.tbLedgerDetail.Size = New System.Drawing.Size(882, 453)
        Me.tbLedgerDetail.TabIndex = 0
        Me.tbLedgerDetail.Text = "Ledger Accounts"
        Me.tbLedgerDetail.ToolTipText = "LEDGER ACCOUNTS"
        Me.tbLedgerDetail.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListView1.FullRowSelect = True
        Me.ListView1.Location = New System.Drawing.Point(0, 0)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(882, 424)
        Me.ListView1.TabIndex = 37
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.Button7)
        Me.Panel9.Controls.Add(Me.Label21)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel9.Location = New System.Drawing.Point(0, 424)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(882, 29)
        Me.Panel9.TabIndex = 44
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(5, 2)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(60, 25)
        Me.Button7.TabIndex = 40
        Me.Button7.Text = "Refresh"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(73, 8)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(273, 13)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Keyboard Shortcuts :  For Export to Excel : Press (Ctlr+E)"
        '
        'tbPending
        '
        Me.tbPending.Controls.Add(Me.ListView2)
        Me.tbPending.Controls.Add(Me.Panel7)
        Me.tbPending.Location = New System.Drawing.Point(4, 22)
        Me.tbPending.Name = "tbPending"
        Me.tbPending.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPending.Size = New System.Drawing.Size(882, 453)
        Me.tbPending.TabIndex = 1
        Me.tbPending.Text = "Payment Voucher Outbox"
        Me.tbPending.UseVisualStyleBackColor = True
        '
        'ListView2
        '
        Me.ListView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListView2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView2.FullRowSelect = True
        Me.ListView2.Location = New System.Drawing.Point(3, 3)
        Me.ListView2.MultiSelect = False
        Me.ListView2.Name = "ListView2"
        Me.ListView2.Size = New System.Drawing.Size(876, 418)
        Me.ListView2.TabIndex = 33
        Me.ListView2.UseCompatibleStateImageBehavior = False
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.ChkStopPaymentVoucher)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(3, 421)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(876, 29)
        Me.Panel7.TabIndex = 43
        '
        'ChkStopPaymentVoucher
        '
        Me.ChkStopPaymentVoucher.AutoSize = True
        Me.ChkStopPaymentVoucher.Location = New System.Drawing.Point(6, 7)
        Me.ChkStopPaymentVoucher.Name = "ChkStopPaymentVoucher"
        Me.ChkStopPaymentVoucher.Size = New System.Drawing.Size(213, 17)
        Me.ChkStopPaymentVoucher.TabIndex = 0
        Me.ChkStopPaymentVoucher.Text = "Stop Fetching Payment Vouchers"
        Me.ChkStopPaymentVoucher.UseVisualStyleBackColor = True
        '
        'tbSalesOutbox
        '
        Me.tbSalesOutbox.Controls.Add(Me.LvSalesOutBox)
        Me.tbSalesOutbox.Controls.Add(Me.Panel8)
        Me.tbSalesOutbox.Location = New System.Drawing.Point(4, 22)
        Me.tbSalesOutbox.Name = "tbSalesOutbox"
        Me.tbSalesOutbox.Size = New System.Drawing.Size(882, 453)
        Me.tbSalesOutbox.TabIndex = 4
        Me.tbSalesOutbox.Text = "Sales Invoice Outbox"
        Me.tbSalesOutbox.UseVisualStyleBackColor = True
        '
        'LvSalesOutBox
        '
        Me.LvSalesOutBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LvSalesOutBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvSalesOutBox.FullRowSelect = True
        Me.LvSalesOutBox.Location = New System.Drawing.Point(0, 0)
        Me.LvSalesOutBox.MultiSelect = False
        Me.LvSalesOutBox.Name = "LvSalesOutBox"
        Me.LvSalesOutBox.Size = New System.Drawing.Size(882, 424)
        Me.LvSalesOutBox.TabIndex = 34
        Me.LvSalesOutBox.UseCompatibleStateImageBehavior = False
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.chkStopSalesVoucher)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel8.Location = New System.Drawing.Point(0, 424)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(882, 29)
        Me.Panel8.TabIndex = 44
        '
        'chkStopSalesVoucher
        '
        Me.chkStopSalesVoucher.AutoSize = True
        Me.chkStopSalesVoucher.Location = New System.Drawing.Point(6, 7)
        Me.chkStopSalesVoucher.Name = "chkStopSalesVoucher"
        Me.chkStopSalesVoucher.Size = New System.Drawing.Size(194, 17)
        Me.chkStopSalesVoucher.TabIndex = 0
        Me.chkStopSalesVoucher.Text = "Stop Fetching Sales Vouchers"
        Me.chkStopSalesVoucher.UseVisualStyleBackColor = True
        '
        'tbSent
        '
        Me.tbSent.Controls.Add(Me.LvVoucherOutbox)
        Me.tbSent.Location = New System.Drawing.Point(4, 22)
        Me.tbSent.Name = "tbSent"
        Me.tbSent.Size = New System.Drawing.Size(882, 453)
        Me.tbSent.TabIndex = 2
        Me.tbSent.Text = "Sent Items"
        Me.tbSent.UseVisualStyleBackColor = True
        '
        'LvVoucherOutbox
        '
        Me.LvVoucherOutbox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LvVoucherOutbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvVoucherOutbox.FullRowSelect = True
        Me.LvVoucherOutbox.Location = New System.Drawing.Point(0, 0)
        Me.LvVoucherOutbox.MultiSelect = False
        Me.LvVoucherOutbox.Name = "LvVoucherOutbox"
        Me.LvVoucherOutbox.Size = New System.Drawing.Size(882, 453)
        Me.LvVoucherOutbox.TabIndex = 34
        Me.LvVoucherOutbox.UseCompatibleStateImageBehavior = False
        '
        'tbInbox
        '
        Me.tbInbox.Controls.Add(Me.LvVoucherInbox)
        Me.tbInbox.Controls.Add(Me.Panel6)
        Me.tbInbox.Location = New System.Drawing.Point(4, 22)
        Me.tbInbox.Name = "tbInbox"
        Me.tbInbox.Size = New System.Drawing.Size(882, 453)
        Me.tbInbox.TabIndex = 3
        Me.tbInbox.Text = "Voucher Inbox"
        Me.tbInbox.UseVisualStyleBackColor = True
        '
        'LvVoucherInbox
        '
        Me.LvVoucherInbox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LvVoucherInbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvVoucherInbox.FullRowSelect = True
        Me.LvVoucherInbox.Location = New System.Drawing.Point(0, 0)
        Me.LvVoucherInbox.MultiSelect = False
        Me.LvVoucherInbox.Name = "LvVoucherInbox"
        Me.LvVoucherInbox.Size = New System.Drawing.Size(882, 424)
        Me.LvVoucherInbox.TabIndex = 40
        Me.LvVoucherInbox.UseCompatibleStateImageBehavior = False
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Label20)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel6.Location = New System.Drawing.Point(0, 424)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(882, 29)
        Me.Panel6.TabIndex = 42
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(7, 8)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(619, 13)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "Keyboard Shortcuts :  Post Voucher : Press  F2;  Skip Voucher : Press  Del;  Expor" & _
            "t to Excel : Press Ctlr+E"
        '
        'tbMessage
        '
        Me.tbMessage.Controls.Add(Me.pnlInboxMessage)
        Me.tbMessage.Controls.Add(Me.pnlSendMessage)
        Me.tbMessage.Controls.Add(Me.pnlFriendList)
        Me.tbMessage.Location = New System.Drawing.Point(4, 22)
        Me.tbMessage.Name = "tbMessage"
        Me.tbMessage.Size = New System.Drawing.Size(882, 453)
        Me.tbMessage.TabIndex = 5
        Me.tbMessage.Text = "Messenger"
        Me.tbMessage.UseVisualStyleBackColor = True
        '
        'pnlInboxMessage
        '
        Me.pnlInboxMessage.BackColor = System.Drawing.Color.White
        Me.pnlInboxMessage.Controls.Add(Me.txtInboxMessage)
        Me.pnlInboxMessage.Controls.Add(Me.Panel5)
        Me.pnlInboxMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlInboxMessage.Location = New System.Drawing.Point(281, 0)
        Me.pnlInboxMessage.Margin = New System.Windows.Forms.Padding(10)
        Me.pnlInboxMessage.Name = "pnlInboxMessage"
        Me.pnlInboxMessage.Padding = New System.Windows.Forms.Padding(15)
        Me.pnlInboxMessage.Size = New System.Drawing.Size(601, 383)
        Me.pnlInboxMessage.TabIndex = 4
        '
        'txtInboxMessage
        '
        Me.txtInboxMessage.BackColor = System.Drawing.Color.White
        Me.txtInboxMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtInboxMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtInboxMessage.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInboxMessage.Location = New System.Drawing.Point(15, 43)
        Me.txtInboxMessage.Margin = New System.Windows.Forms.Padding(15)
        Me.txtInboxMessage.Name = "txtInboxMessage"
        Me.txtInboxMessage.ReadOnly = True
        Me.txtInboxMessage.Size = New System.Drawing.Size(571, 325)
        Me.txtInboxMessage.TabIndex = 5
        Me.txtInboxMessage.Text = ""
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.Transparent
        Me.Panel5.BackgroundImage = CType(resources.GetObject("Panel5.BackgroundImage"), System.Drawing.Image)
        Me.Panel5.Controls.Add(Me.LinkLabel2)
        Me.Panel5.Controls.Add(Me.LinkLabel1)
        Me.Panel5.Controls.Add(Me.lblSendToParty)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(15, 15)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(571, 28)
        Me.Panel5.TabIndex = 1
        '
        'LinkLabel2
        '
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Location = New System.Drawing.Point(473, 8)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(38, 13)
        Me.LinkLabel2.TabIndex = 2
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "Clear"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(336, 7)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(112, 13)
        Me.LinkLabel1.TabIndex = 1
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Back to Friend List"
        '
        'lblSendToParty
        '
        Me.lblSendToParty.AutoSize = True
        Me.lblSendToParty.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSendToParty.Location = New System.Drawing.Point(22, 10)
        Me.lblSendToParty.Name = "lblSendToParty"
        Me.lblSendToParty.Size = New System.Drawing.Size(0, 13)
        Me.lblSendToParty.TabIndex = 0
        '
        'pnlSendMessage
        '
        Me.pnlSendMessage.Controls.Add(Me.Panel4)
        Me.pnlSendMessage.Controls.Add(Me.Panel3)
        Me.pnlSendMessage.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlSendMessage.Location = New System.Drawing.Point(281, 383)
        Me.pnlSendMessage.Name = "pnlSendMessage"
        Me.pnlSendMessage.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlSendMessage.Size = New System.Drawing.Size(601, 70)
        Me.pnlSendMessage.TabIndex = 3
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.txtOutboxMessage)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(5, 5)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel4.Size = New System.Drawing.Size(474, 60)
        Me.Panel4.TabIndex = 1
        '
        'txtOutboxMessage
        '
        Me.txtOutboxMessage.AcceptsTab = True
        Me.txtOutboxMessage.BackColor = System.Drawing.Color.LightCyan
        Me.txtOutboxMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtOutboxMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtOutboxMessage.Enabled = False
        Me.txtOutboxMessage.Location = New System.Drawing.Point(5, 5)
        Me.txtOutboxMessage.Name = "txtOutboxMessage"
        Me.txtOutboxMessage.Size = New System.Drawing.Size(464, 50)
        Me.txtOutboxMessage.TabIndex = 2
        Me.txtOutboxMessage.Text = ""
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Button8)
        Me.Panel3.Controls.Add(Me.btSendMessage)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel3.Location = New System.Drawing.Point(479, 5)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Padding = New System.Windows.Forms.Padding(2)
        Me.Panel3.Size = New System.Drawing.Size(117, 60)
        Me.Panel3.TabIndex = 0
        '
        'Button8
        '
        Me.Button8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Button8.Location = New System.Drawing.Point(2, 28)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(113, 30)
        Me.Button8.TabIndex = 4
        Me.Button8.Text = "Cancel"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'btSendMessage
        '
        Me.btSendMessage.Dock = System.Windows.Forms.DockStyle.Top
        Me.btSendMessage.Location = New System.Drawing.Point(2, 2)
        Me.btSendMessage.Name = "btSendMessage"
        Me.btSendMessage.Size = New System.Drawing.Size(113, 30)
        Me.btSendMessage.TabIndex = 3
        Me.btSendMessage.Text = "Send"
        Me.btSendMessage.UseVisualStyleBackColor = True
        '
        'pnlFriendList
        '
        Me.pnlFriendList.Controls.Add(Me.LvFriendListMessage)
        Me.pnlFriendList.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlFriendList.Location = New System.Drawing.Point(0, 0)
        Me.pnlFriendList.Name = "pnlFriendList"
        Me.pnlFriendList.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlFriendList.Size = New System.Drawing.Size(281, 453)
        Me.pnlFriendList.TabIndex = 1
        '
        'LvFriendListMessage
        '
        Me.LvFriendListMessage.BackColor = System.Drawing.SystemColors.Menu
        Me.LvFriendListMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvFriendListMessage.Font = New System.Drawing.Font("Meiryo", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LvFriendListMessage.FullRowSelect = True
        Me.LvFriendListMessage.GridLines = True
        Me.LvFriendListMessage.Location = New System.Drawing.Point(5, 5)
        Me.LvFriendListMessage.Name = "LvFriendListMessage"
        Me.LvFriendListMessage.Size = New System.Drawing.Size(271, 443)
        Me.LvFriendListMessage.TabIndex = 1
        Me.LvFriendListMessage.UseCompatibleStateImageBehavior = False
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
        Me.btVerify.Text = "Invite"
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
        Me.lblCmpName.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCmpName.Location = New System.Drawing.Point(5, 24)
        Me.lblCmpName.Name = "lblCmpName"
        Me.lblCmpName.Size = New System.Drawing.Size(108, 13)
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
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Verdana", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(11, 26)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(230, 12)
        Me.Label15.TabIndex = 59
        Me.Label15.Text = "ElmeTro Version 1.5 - For Tally Users"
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
        Me.pnlVoucher.Controls.Add(Me.lblmasterid)
        Me.pnlVoucher.Controls.Add(Me.txtVDelete)
        Me.pnlVoucher.Controls.Add(Me.txtVdate)
        Me.pnlVoucher.Controls.Add(Me.chkAsk)
        Me.pnlVoucher.Controls.Add(Me.cmbBank)
        Me.pnlVoucher.Controls.Add(Me.lblBank)
        Me.pnlVoucher.Controls.Add(Me.GUID)
        Me.pnlVoucher.Controls.Add(Me.lblPostType)
        Me.pnlVoucher.Controls.Add(Me.Button3)
        Me.pnlVoucher.Controls.Add(Me.txtPostLater)
        Me.pnlVoucher.Controls.Add(Me.BtPostVoucher)
        Me.pnlVoucher.Controls.Add(Me.lblNarration)
        Me.pnlVoucher.Controls.Add(Me.txtNarration)
        Me.pnlVoucher.Controls.Add(Me.lblVoucherType)
        Me.pnlVoucher.Controls.Add(Me.lblPartyName)
        Me.pnlVoucher.Controls.Add(Me.lblVDate)
        Me.pnlVoucher.Location = New System.Drawing.Point(223, 162)
        Me.pnlVoucher.Name = "pnlVoucher"
        Me.pnlVoucher.Size = New System.Drawing.Size(479, 246)
        Me.pnlVoucher.TabIndex = 36
        Me.pnlVoucher.Visible = False
        '
        'LvVoucherDetail
        '
        Me.LvVoucherDetail.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LvVoucherDetail.FullRowSelect = True
        Me.LvVoucherDetail.Location = New System.Drawing.Point(19, 72)
        Me.LvVoucherDetail.Name = "LvVoucherDetail"
        Me.LvVoucherDetail.Size = New System.Drawing.Size(451, 71)
        Me.LvVoucherDetail.TabIndex = 7
        Me.LvVoucherDetail.UseCompatibleStateImageBehavior = False
        '
        'lblmasterid
        '
        Me.lblmasterid.AutoSize = True
        Me.lblmasterid.Location = New System.Drawing.Point(225, 86)
        Me.lblmasterid.Name = "lblmasterid"
        Me.lblmasterid.Size = New System.Drawing.Size(46, 13)
        Me.lblmasterid.TabIndex = 23
        Me.lblmasterid.Text = "masterid"
        Me.lblmasterid.Visible = False
        '
        'txtVDelete
        '
        Me.txtVDelete.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVDelete.Location = New System.Drawing.Point(244, 194)
        Me.txtVDelete.Name = "txtVDelete"
        Me.txtVDelete.Size = New System.Drawing.Size(63, 38)
        Me.txtVDelete.TabIndex = 22
        Me.txtVDelete.Text = "Skip"
        Me.txtVDelete.UseVisualStyleBackColor = True
        '
        'txtVdate
        '
        Me.txtVdate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVdate.Location = New System.Drawing.Point(394, 42)
        Me.txtVdate.Mask = "00-00-0000"
        Me.txtVdate.Name = "txtVdate"
        Me.txtVdate.Size = New System.Drawing.Size(73, 21)
        Me.txtVdate.TabIndex = 21
        '
        'chkAsk
        '
        Me.chkAsk.AutoSize = True
        Me.chkAsk.BackColor = System.Drawing.Color.Transparent
        Me.chkAsk.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAsk.Location = New System.Drawing.Point(90, 174)
        Me.chkAsk.Name = "chkAsk"
        Me.chkAsk.Size = New System.Drawing.Size(378, 17)
        Me.chkAsk.TabIndex = 20
        Me.chkAsk.Text = "Don’t ask again for this party from next transaction onwards?"
        Me.chkAsk.UseVisualStyleBackColor = False
        '
        'cmbBank
        '
        Me.cmbBank.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbBank.FormattingEnabled = True
        Me.cmbBank.Location = New System.Drawing.Point(170, 149)
        Me.cmbBank.Name = "cmbBank"
        Me.cmbBank.Size = New System.Drawing.Size(298, 21)
        Me.cmbBank.TabIndex = 19
        '
        'lblBank
        '
        Me.lblBank.AutoSize = True
        Me.lblBank.BackColor = System.Drawing.Color.Transparent
        Me.lblBank.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBank.Location = New System.Drawing.Point(19, 152)
        Me.lblBank.Name = "lblBank"
        Me.lblBank.Size = New System.Drawing.Size(129, 13)
        Me.lblBank.TabIndex = 18
        Me.lblBank.Text = "Select Bank for Debit"
        '
        'GUID
        '
        Me.GUID.AutoSize = True
        Me.GUID.Location = New System.Drawing.Point(201, 45)
        Me.GUID.Name = "GUID"
        Me.GUID.Size = New System.Drawing.Size(0, 13)
        Me.GUID.TabIndex = 16
        Me.GUID.Visible = False
        '
        'lblPostType
        '
        Me.lblPostType.AutoSize = True
        Me.lblPostType.BackColor = System.Drawing.Color.Transparent
        Me.lblPostType.Location = New System.Drawing.Point(0, 0)
        Me.lblPostType.Name = "lblPostType"
        Me.lblPostType.Size = New System.Drawing.Size(39, 13)
        Me.lblPostType.TabIndex = 15
        Me.lblPostType.Text = "Label9"
        Me.lblPostType.Visible = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(454, 3)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(20, 23)
        Me.Button3.TabIndex = 14
        Me.Button3.Text = "X"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'txtPostLater
        '
        Me.txtPostLater.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPostLater.Location = New System.Drawing.Point(392, 194)
        Me.txtPostLater.Name = "txtPostLater"
        Me.txtPostLater.Size = New System.Drawing.Size(78, 38)
        Me.txtPostLater.TabIndex = 13
        Me.txtPostLater.Text = "Send Later"
        Me.txtPostLater.UseVisualStyleBackColor = True
        '
        'BtPostVoucher
        '
        Me.BtPostVoucher.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtPostVoucher.Location = New System.Drawing.Point(310, 194)
        Me.BtPostVoucher.Name = "BtPostVoucher"
        Me.BtPostVoucher.Size = New System.Drawing.Size(77, 38)
        Me.BtPostVoucher.TabIndex = 11
        Me.BtPostVoucher.Text = "Send Now"
        Me.BtPostVoucher.UseVisualStyleBackColor = True
        '
        'lblNarration
        '
        Me.lblNarration.AutoSize = True
        Me.lblNarration.BackColor = System.Drawing.Color.Transparent
        Me.lblNarration.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNarration.Location = New System.Drawing.Point(16, 178)
        Me.lblNarration.Name = "lblNarration"
        Me.lblNarration.Size = New System.Drawing.Size(60, 13)
        Me.lblNarration.TabIndex = 10
        Me.lblNarration.Text = "Narration"
        '
        'txtNarration
        '
        Me.txtNarration.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNarration.Location = New System.Drawing.Point(19, 194)
        Me.txtNarration.Multiline = True
        Me.txtNarration.Name = "txtNarration"
        Me.txtNarration.Size = New System.Drawing.Size(219, 38)
        Me.txtNarration.TabIndex = 9
        '
        'lblVoucherType
        '
        Me.lblVoucherType.AutoSize = True
        Me.lblVoucherType.BackColor = System.Drawing.Color.Transparent
        Me.lblVoucherType.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVoucherType.Location = New System.Drawing.Point(19, 45)
        Me.lblVoucherType.Name = "lblVoucherType"
        Me.lblVoucherType.Size = New System.Drawing.Size(84, 13)
        Me.lblVoucherType.TabIndex = 8
        Me.lblVoucherType.Text = "Voucher Type"
        '
        'lblPartyName
        '
        Me.lblPartyName.AutoSize = True
        Me.lblPartyName.BackColor = System.Drawing.Color.Transparent
        Me.lblPartyName.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPartyName.Location = New System.Drawing.Point(17, 19)
        Me.lblPartyName.Name = "lblPartyName"
        Me.lblPartyName.Size = New System.Drawing.Size(85, 14)
        Me.lblPartyName.TabIndex = 1
        Me.lblPartyName.Text = "Party Name"
        '
        'lblVDate
        '
        Me.lblVDate.AutoSize = True
        Me.lblVDate.BackColor = System.Drawing.Color.Transparent
        Me.lblVDate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVDate.Location = New System.Drawing.Point(342, 45)
        Me.lblVDate.Name = "lblVDate"
        Me.lblVDate.Size = New System.Drawing.Size(34, 13)
        Me.lblVDate.TabIndex = 0
        Me.lblVDate.Text = "Date"
        Me.lblVDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblVDate.Visible = False
        '
        'pnlSales
        '
        Me.pnlSales.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSales.Controls.Add(Me.lblGodownNameSalesOutbox)
        Me.pnlSales.Controls.Add(Me.lblBatchNameSalesOutbox)
        Me.pnlSales.Controls.Add(Me.lblItemAmountSalesOutbox)
        Me.pnlSales.Controls.Add(Me.lblTaxParentOutbox)
        Me.pnlSales.Controls.Add(Me.lblNetAmount)
        Me.pnlSales.Controls.Add(Me.lblTaxAmountOutbox)
        Me.pnlSales.Controls.Add(Me.lblTaxRateOutbox)
        Me.pnlSales.Controls.Add(Me.lblTaxNameOutBox)
        Me.pnlSales.Controls.Add(Me.lblUnitOutbox)
        Me.pnlSales.Controls.Add(Me.lblRateOutbox)
        Me.pnlSales.Controls.Add(Me.lblQtyOutbox)
        Me.pnlSales.Controls.Add(Me.lblItemOutbox)
        Me.pnlSales.Controls.Add(Me.LvVoucherDetailSales)
        Me.pnlSales.Controls.Add(Me.lblmasteridsales)
        Me.pnlSales.Controls.Add(Me.txtVDeleteSales)
        Me.pnlSales.Controls.Add(Me.txtVDateSales)
        Me.pnlSales.Controls.Add(Me.chkAskSales)
        Me.pnlSales.Controls.Add(Me.GUIDSales)
        Me.pnlSales.Controls.Add(Me.lblPostTypeSales)
        Me.pnlSales.Controls.Add(Me.Button6)
        Me.pnlSales.Controls.Add(Me.txtPostLaterSales)
        Me.pnlSales.Controls.Add(Me.BtPostVoucherSales)
        Me.pnlSales.Controls.Add(Me.Label12)
        Me.pnlSales.Controls.Add(Me.txtNarrationSales)
        Me.pnlSales.Controls.Add(Me.lblVoucherTypeSales)
        Me.pnlSales.Controls.Add(Me.lblPartyNameSales)
        Me.pnlSales.Controls.Add(Me.lblVDateSales)
        Me.pnlSales.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlSales.Location = New System.Drawing.Point(37, 108)
        Me.pnlSales.Name = "pnlSales"
        Me.pnlSales.Size = New System.Drawing.Size(635, 389)
        Me.pnlSales.TabIndex = 41
        Me.pnlSales.Visible = False
        '
        'lblGodownNameSalesOutbox
        '
        Me.lblGodownNameSalesOutbox.AutoSize = True
        Me.lblGodownNameSalesOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblGodownNameSalesOutbox.Location = New System.Drawing.Point(186, 17)
        Me.lblGodownNameSalesOutbox.Name = "lblGodownNameSalesOutbox"
        Me.lblGodownNameSalesOutbox.Size = New System.Drawing.Size(86, 13)
        Me.lblGodownNameSalesOutbox.TabIndex = 35
        Me.lblGodownNameSalesOutbox.Text = "GodownName"
        Me.lblGodownNameSalesOutbox.Visible = False
        '
        'lblBatchNameSalesOutbox
        '
        Me.lblBatchNameSalesOutbox.AutoSize = True
        Me.lblBatchNameSalesOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblBatchNameSalesOutbox.Location = New System.Drawing.Point(114, 15)
        Me.lblBatchNameSalesOutbox.Name = "lblBatchNameSalesOutbox"
        Me.lblBatchNameSalesOutbox.Size = New System.Drawing.Size(72, 13)
        Me.lblBatchNameSalesOutbox.TabIndex = 34
        Me.lblBatchNameSalesOutbox.Text = "BatchName"
        Me.lblBatchNameSalesOutbox.Visible = False
        '
        'lblItemAmountSalesOutbox
        '
        Me.lblItemAmountSalesOutbox.AutoSize = True
        Me.lblItemAmountSalesOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblItemAmountSalesOutbox.Location = New System.Drawing.Point(157, 5)
        Me.lblItemAmountSalesOutbox.Name = "lblItemAmountSalesOutbox"
        Me.lblItemAmountSalesOutbox.Size = New System.Drawing.Size(78, 13)
        Me.lblItemAmountSalesOutbox.TabIndex = 33
        Me.lblItemAmountSalesOutbox.Text = "ItemAmount"
        Me.lblItemAmountSalesOutbox.Visible = False
        '
        'lblTaxParentOutbox
        '
        Me.lblTaxParentOutbox.AutoSize = True
        Me.lblTaxParentOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxParentOutbox.Location = New System.Drawing.Point(290, 23)
        Me.lblTaxParentOutbox.Name = "lblTaxParentOutbox"
        Me.lblTaxParentOutbox.Size = New System.Drawing.Size(60, 13)
        Me.lblTaxParentOutbox.TabIndex = 32
        Me.lblTaxParentOutbox.Text = "TaxName"
        Me.lblTaxParentOutbox.Visible = False
        '
        'lblNetAmount
        '
        Me.lblNetAmount.AutoSize = True
        Me.lblNetAmount.BackColor = System.Drawing.Color.Transparent
        Me.lblNetAmount.Location = New System.Drawing.Point(127, 323)
        Me.lblNetAmount.Name = "lblNetAmount"
        Me.lblNetAmount.Size = New System.Drawing.Size(78, 13)
        Me.lblNetAmount.TabIndex = 31
        Me.lblNetAmount.Text = "TotalAmount"
        Me.lblNetAmount.Visible = False
        '
        'lblTaxAmountOutbox
        '
        Me.lblTaxAmountOutbox.AutoSize = True
        Me.lblTaxAmountOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxAmountOutbox.Location = New System.Drawing.Point(292, 36)
        Me.lblTaxAmountOutbox.Name = "lblTaxAmountOutbox"
        Me.lblTaxAmountOutbox.Size = New System.Drawing.Size(71, 13)
        Me.lblTaxAmountOutbox.TabIndex = 30
        Me.lblTaxAmountOutbox.Text = "TaxAmount"
        Me.lblTaxAmountOutbox.Visible = False
        '
        'lblTaxRateOutbox
        '
        Me.lblTaxRateOutbox.AutoSize = True
        Me.lblTaxRateOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxRateOutbox.Location = New System.Drawing.Point(488, 7)
        Me.lblTaxRateOutbox.Name = "lblTaxRateOutbox"
        Me.lblTaxRateOutbox.Size = New System.Drawing.Size(53, 13)
        Me.lblTaxRateOutbox.TabIndex = 29
        Me.lblTaxRateOutbox.Text = "TaxRate"
        Me.lblTaxRateOutbox.Visible = False
        '
        'lblTaxNameOutBox
        '
        Me.lblTaxNameOutBox.AutoSize = True
        Me.lblTaxNameOutBox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxNameOutBox.Location = New System.Drawing.Point(416, 7)
        Me.lblTaxNameOutBox.Name = "lblTaxNameOutBox"
        Me.lblTaxNameOutBox.Size = New System.Drawing.Size(60, 13)
        Me.lblTaxNameOutBox.TabIndex = 28
        Me.lblTaxNameOutBox.Text = "TaxName"
        Me.lblTaxNameOutBox.Visible = False
        '
        'lblUnitOutbox
        '
        Me.lblUnitOutbox.AutoSize = True
        Me.lblUnitOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblUnitOutbox.Location = New System.Drawing.Point(354, 5)
        Me.lblUnitOutbox.Name = "lblUnitOutbox"
        Me.lblUnitOutbox.Size = New System.Drawing.Size(29, 13)
        Me.lblUnitOutbox.TabIndex = 27
        Me.lblUnitOutbox.Text = "Unit"
        Me.lblUnitOutbox.Visible = False
        '
        'lblRateOutbox
        '
        Me.lblRateOutbox.AutoSize = True
        Me.lblRateOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblRateOutbox.Location = New System.Drawing.Point(289, 5)
        Me.lblRateOutbox.Name = "lblRateOutbox"
        Me.lblRateOutbox.Size = New System.Drawing.Size(33, 13)
        Me.lblRateOutbox.TabIndex = 26
        Me.lblRateOutbox.Text = "Rate"
        Me.lblRateOutbox.Visible = False
        '
        'lblQtyOutbox
        '
        Me.lblQtyOutbox.AutoSize = True
        Me.lblQtyOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblQtyOutbox.Location = New System.Drawing.Point(203, 4)
        Me.lblQtyOutbox.Name = "lblQtyOutbox"
        Me.lblQtyOutbox.Size = New System.Drawing.Size(27, 13)
        Me.lblQtyOutbox.TabIndex = 25
        Me.lblQtyOutbox.Text = "Qty"
        Me.lblQtyOutbox.Visible = False
        '
        'lblItemOutbox
        '
        Me.lblItemOutbox.AutoSize = True
        Me.lblItemOutbox.BackColor = System.Drawing.Color.Transparent
        Me.lblItemOutbox.Location = New System.Drawing.Point(114, 4)
        Me.lblItemOutbox.Name = "lblItemOutbox"
        Me.lblItemOutbox.Size = New System.Drawing.Size(34, 13)
        Me.lblItemOutbox.TabIndex = 24
        Me.lblItemOutbox.Text = "Item"
        Me.lblItemOutbox.Visible = False
        '
        'LvVoucherDetailSales
        '
        Me.LvVoucherDetailSales.FullRowSelect = True
        Me.LvVoucherDetailSales.GridLines = True
        Me.LvVoucherDetailSales.Location = New System.Drawing.Point(19, 67)
        Me.LvVoucherDetailSales.Name = "LvVoucherDetailSales"
        Me.LvVoucherDetailSales.Size = New System.Drawing.Size(608, 250)
        Me.LvVoucherDetailSales.TabIndex = 7
        Me.LvVoucherDetailSales.UseCompatibleStateImageBehavior = False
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
        'txtVDeleteSales
        '
        Me.txtVDeleteSales.Location = New System.Drawing.Point(372, 342)
        Me.txtVDeleteSales.Name = "txtVDeleteSales"
        Me.txtVDeleteSales.Size = New System.Drawing.Size(75, 38)
        Me.txtVDeleteSales.TabIndex = 22
        Me.txtVDeleteSales.Text = "Skip"
        Me.txtVDeleteSales.UseVisualStyleBackColor = True
        '
        'txtVDateSales
        '
        Me.txtVDateSales.Location = New System.Drawing.Point(554, 38)
        Me.txtVDateSales.Mask = "00-00-0000"
        Me.txtVDateSales.Name = "txtVDateSales"
        Me.txtVDateSales.Size = New System.Drawing.Size(73, 21)
        Me.txtVDateSales.TabIndex = 21
        '
        'chkAskSales
        '
        Me.chkAskSales.AutoSize = True
        Me.chkAskSales.BackColor = System.Drawing.Color.Transparent
        Me.chkAskSales.Location = New System.Drawing.Point(252, 322)
        Me.chkAskSales.Name = "chkAskSales"
        Me.chkAskSales.Size = New System.Drawing.Size(378, 17)
        Me.chkAskSales.TabIndex = 20
        Me.chkAskSales.Text = "Don’t ask again for this party from next transaction onwards?"
        Me.chkAskSales.UseVisualStyleBackColor = False
        '
        'GUIDSales
        '
        Me.GUIDSales.AutoSize = True
        Me.GUIDSales.Location = New System.Drawing.Point(201, 45)
        Me.GUIDSales.Name = "GUIDSales"
        Me.GUIDSales.Size = New System.Drawing.Size(0, 13)
        Me.GUIDSales.TabIndex = 16
        Me.GUIDSales.Visible = False
        '
        'lblPostTypeSales
        '
        Me.lblPostTypeSales.AutoSize = True
        Me.lblPostTypeSales.BackColor = System.Drawing.Color.Transparent
        Me.lblPostTypeSales.Location = New System.Drawing.Point(0, 0)
        Me.lblPostTypeSales.Name = "lblPostTypeSales"
        Me.lblPostTypeSales.Size = New System.Drawing.Size(44, 13)
        Me.lblPostTypeSales.TabIndex = 15
        Me.lblPostTypeSales.Text = "Label9"
        Me.lblPostTypeSales.Visible = False
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(610, 3)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(20, 23)
        Me.Button6.TabIndex = 14
        Me.Button6.Text = "X"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'txtPostLaterSales
        '
        Me.txtPostLaterSales.Location = New System.Drawing.Point(545, 342)
        Me.txtPostLaterSales.Name = "txtPostLaterSales"
        Me.txtPostLaterSales.Size = New System.Drawing.Size(80, 38)
        Me.txtPostLaterSales.TabIndex = 13
        Me.txtPostLaterSales.Text = "Send Later"
        Me.txtPostLaterSales.UseVisualStyleBackColor = True
        '
        'BtPostVoucherSales
        '
        Me.BtPostVoucherSales.Location = New System.Drawing.Point(453, 342)
        Me.BtPostVoucherSales.Name = "BtPostVoucherSales"
        Me.BtPostVoucherSales.Size = New System.Drawing.Size(87, 38)
        Me.BtPostVoucherSales.TabIndex = 11
        Me.BtPostVoucherSales.Text = "Send Now"
        Me.BtPostVoucherSales.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(16, 326)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 13)
        Me.Label12.TabIndex = 10
        Me.Label12.Text = "Narration"
        '
        'txtNarrationSales
        '
        Me.txtNarrationSales.Location = New System.Drawing.Point(19, 342)
        Me.txtNarrationSales.Multiline = True
        Me.txtNarrationSales.Name = "txtNarrationSales"
        Me.txtNarrationSales.Size = New System.Drawing.Size(347, 38)
        Me.txtNarrationSales.TabIndex = 9
        '
        'lblVoucherTypeSales
        '
        Me.lblVoucherTypeSales.AutoSize = True
        Me.lblVoucherTypeSales.BackColor = System.Drawing.Color.Transparent
        Me.lblVoucherTypeSales.Location = New System.Drawing.Point(19, 45)
        Me.lblVoucherTypeSales.Name = "lblVoucherTypeSales"
        Me.lblVoucherTypeSales.Size = New System.Drawing.Size(84, 13)
        Me.lblVoucherTypeSales.TabIndex = 8
        Me.lblVoucherTypeSales.Text = "Voucher Type"
        '
        'lblPartyNameSales
        '
        Me.lblPartyNameSales.AutoSize = True
        Me.lblPartyNameSales.BackColor = System.Drawing.Color.Transparent
        Me.lblPartyNameSales.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPartyNameSales.Location = New System.Drawing.Point(17, 19)
        Me.lblPartyNameSales.Name = "lblPartyNameSales"
        Me.lblPartyNameSales.Size = New System.Drawing.Size(85, 14)
        Me.lblPartyNameSales.TabIndex = 1
        Me.lblPartyNameSales.Text = "Party Name"
        '
        'lblVDateSales
        '
        Me.lblVDateSales.AutoSize = True
        Me.lblVDateSales.BackColor = System.Drawing.Color.Transparent
        Me.lblVDateSales.Location = New System.Drawing.Point(502, 41)
        Me.lblVDateSales.Name = "lblVDateSales"
        Me.lblVDateSales.Size = New System.Drawing.Size(34, 13)
        Me.lblVDateSales.TabIndex = 0
        Me.lblVDateSales.Text = "Date"
        Me.lblVDateSales.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblVDateSales.Visible = False
        '
        'pnlSalesInbox
        '
        Me.pnlSalesInbox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSalesInbox.Controls.Add(Me.lblGodownNameSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblBatchNameSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblItemAmountSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblTaxParentInbox)
        Me.pnlSalesInbox.Controls.Add(Me.LvVoucherDetailSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblNetAmountInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblTaxAmountInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblTaxRateInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblTaxNameInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblUnitInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblRateInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblQtyInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblItemInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblmasteridsalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.txtVDeleteSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.txtVDateSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.chkAskSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.GUIDSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblPostTypeSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.Button4)
        Me.pnlSalesInbox.Controls.Add(Me.txtPostLaterSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.BtPostVoucherSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.Label6)
        Me.pnlSalesInbox.Controls.Add(Me.txtNarrationSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblVoucherTypeSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblPartyNameSalesInbox)
        Me.pnlSalesInbox.Controls.Add(Me.lblVDateSalesInbox)
        Me.pnlSalesInbox.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlSalesInbox.Location = New System.Drawing.Point(93, 122)
        Me.pnlSalesInbox.Name = "pnlSalesInbox"
        Me.pnlSalesInbox.Size = New System.Drawing.Size(635, 389)
        Me.pnlSalesInbox.TabIndex = 43
        Me.pnlSalesInbox.Visible = False
        '
        'lblGodownNameSalesInbox
        '
        Me.lblGodownNameSalesInbox.AutoSize = True
        Me.lblGodownNameSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblGodownNameSalesInbox.Location = New System.Drawing.Point(309, 19)
        Me.lblGodownNameSalesInbox.Name = "lblGodownNameSalesInbox"
        Me.lblGodownNameSalesInbox.Size = New System.Drawing.Size(86, 13)
        Me.lblGodownNameSalesInbox.TabIndex = 37
        Me.lblGodownNameSalesInbox.Text = "GodownName"
        Me.lblGodownNameSalesInbox.Visible = False
        '
        'lblBatchNameSalesInbox
        '
        Me.lblBatchNameSalesInbox.AutoSize = True
        Me.lblBatchNameSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblBatchNameSalesInbox.Location = New System.Drawing.Point(237, 17)
        Me.lblBatchNameSalesInbox.Name = "lblBatchNameSalesInbox"
        Me.lblBatchNameSalesInbox.Size = New System.Drawing.Size(72, 13)
        Me.lblBatchNameSalesInbox.TabIndex = 36
        Me.lblBatchNameSalesInbox.Text = "BatchName"
        Me.lblBatchNameSalesInbox.Visible = False
        '
        'lblItemAmountSalesInbox
        '
        Me.lblItemAmountSalesInbox.AutoSize = True
        Me.lblItemAmountSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblItemAmountSalesInbox.Location = New System.Drawing.Point(138, 19)
        Me.lblItemAmountSalesInbox.Name = "lblItemAmountSalesInbox"
        Me.lblItemAmountSalesInbox.Size = New System.Drawing.Size(78, 13)
        Me.lblItemAmountSalesInbox.TabIndex = 34
        Me.lblItemAmountSalesInbox.Text = "ItemAmount"
        Me.lblItemAmountSalesInbox.Visible = False
        '
        'lblTaxParentInbox
        '
        Me.lblTaxParentInbox.AutoSize = True
        Me.lblTaxParentInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxParentInbox.Location = New System.Drawing.Point(375, 38)
        Me.lblTaxParentInbox.Name = "lblTaxParentInbox"
        Me.lblTaxParentInbox.Size = New System.Drawing.Size(64, 13)
        Me.lblTaxParentInbox.TabIndex = 33
        Me.lblTaxParentInbox.Text = "TaxParent"
        Me.lblTaxParentInbox.Visible = False
        '
        'LvVoucherDetailSalesInbox
        '
        Me.LvVoucherDetailSalesInbox.AutoSize = True
        Me.LvVoucherDetailSalesInbox.CheckedImage = CType(resources.GetObject("LvVoucherDetailSalesInbox.CheckedImage"), System.Drawing.Bitmap)
        Me.LvVoucherDetailSalesInbox.DefaultFont = New System.Drawing.Font("Verdana", 8.25!)
        Me.LvVoucherDetailSalesInbox.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.LvVoucherDetailSalesInbox.GridLiness = True
        Me.LvVoucherDetailSalesInbox.Location = New System.Drawing.Point(8, 66)
        Me.LvVoucherDetailSalesInbox.MultiSelect = False
        Me.LvVoucherDetailSalesInbox.Name = "LvVoucherDetailSalesInbox"
        Me.LvVoucherDetailSalesInbox.Size = New System.Drawing.Size(617, 250)
        Me.LvVoucherDetailSalesInbox.TabIndex = 32
        Me.LvVoucherDetailSalesInbox.UncheckedImage = CType(resources.GetObject("LvVoucherDetailSalesInbox.UncheckedImage"), System.Drawing.Bitmap)
        '
        'lblNetAmountInbox
        '
        Me.lblNetAmountInbox.AutoSize = True
        Me.lblNetAmountInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblNetAmountInbox.Location = New System.Drawing.Point(120, 323)
        Me.lblNetAmountInbox.Name = "lblNetAmountInbox"
        Me.lblNetAmountInbox.Size = New System.Drawing.Size(78, 13)
        Me.lblNetAmountInbox.TabIndex = 31
        Me.lblNetAmountInbox.Text = "TotalAmount"
        Me.lblNetAmountInbox.Visible = False
        '
        'lblTaxAmountInbox
        '
        Me.lblTaxAmountInbox.AutoSize = True
        Me.lblTaxAmountInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxAmountInbox.Location = New System.Drawing.Point(292, 36)
        Me.lblTaxAmountInbox.Name = "lblTaxAmountInbox"
        Me.lblTaxAmountInbox.Size = New System.Drawing.Size(71, 13)
        Me.lblTaxAmountInbox.TabIndex = 30
        Me.lblTaxAmountInbox.Text = "TaxAmount"
        Me.lblTaxAmountInbox.Visible = False
        '
        'lblTaxRateInbox
        '
        Me.lblTaxRateInbox.AutoSize = True
        Me.lblTaxRateInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxRateInbox.Location = New System.Drawing.Point(488, 7)
        Me.lblTaxRateInbox.Name = "lblTaxRateInbox"
        Me.lblTaxRateInbox.Size = New System.Drawing.Size(53, 13)
        Me.lblTaxRateInbox.TabIndex = 29
        Me.lblTaxRateInbox.Text = "TaxRate"
        Me.lblTaxRateInbox.Visible = False
        '
        'lblTaxNameInbox
        '
        Me.lblTaxNameInbox.AutoSize = True
        Me.lblTaxNameInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxNameInbox.Location = New System.Drawing.Point(416, 7)
        Me.lblTaxNameInbox.Name = "lblTaxNameInbox"
        Me.lblTaxNameInbox.Size = New System.Drawing.Size(60, 13)
        Me.lblTaxNameInbox.TabIndex = 28
        Me.lblTaxNameInbox.Text = "TaxName"
        Me.lblTaxNameInbox.Visible = False
        '
        'lblUnitInbox
        '
        Me.lblUnitInbox.AutoSize = True
        Me.lblUnitInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblUnitInbox.Location = New System.Drawing.Point(354, 5)
        Me.lblUnitInbox.Name = "lblUnitInbox"
        Me.lblUnitInbox.Size = New System.Drawing.Size(29, 13)
        Me.lblUnitInbox.TabIndex = 27
        Me.lblUnitInbox.Text = "Unit"
        Me.lblUnitInbox.Visible = False
        '
        'lblRateInbox
        '
        Me.lblRateInbox.AutoSize = True
        Me.lblRateInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblRateInbox.Location = New System.Drawing.Point(289, 5)
        Me.lblRateInbox.Name = "lblRateInbox"
        Me.lblRateInbox.Size = New System.Drawing.Size(33, 13)
        Me.lblRateInbox.TabIndex = 26
        Me.lblRateInbox.Text = "Rate"
        Me.lblRateInbox.Visible = False
        '
        'lblQtyInbox
        '
        Me.lblQtyInbox.AutoSize = True
        Me.lblQtyInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblQtyInbox.Location = New System.Drawing.Point(203, 4)
        Me.lblQtyInbox.Name = "lblQtyInbox"
        Me.lblQtyInbox.Size = New System.Drawing.Size(27, 13)
        Me.lblQtyInbox.TabIndex = 25
        Me.lblQtyInbox.Text = "Qty"
        Me.lblQtyInbox.Visible = False
        '
        'lblItemInbox
        '
        Me.lblItemInbox.AutoSize = True
        Me.lblItemInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblItemInbox.Location = New System.Drawing.Point(114, 4)
        Me.lblItemInbox.Name = "lblItemInbox"
        Me.lblItemInbox.Size = New System.Drawing.Size(34, 13)
        Me.lblItemInbox.TabIndex = 24
        Me.lblItemInbox.Text = "Item"
        Me.lblItemInbox.Visible = False
        '
        'lblmasteridsalesInbox
        '
        Me.lblmasteridsalesInbox.AutoSize = True
        Me.lblmasteridsalesInbox.Location = New System.Drawing.Point(225, 86)
        Me.lblmasteridsalesInbox.Name = "lblmasteridsalesInbox"
        Me.lblmasteridsalesInbox.Size = New System.Drawing.Size(57, 13)
        Me.lblmasteridsalesInbox.TabIndex = 23
        Me.lblmasteridsalesInbox.Text = "masterid"
        Me.lblmasteridsalesInbox.Visible = False
        '
        'txtVDeleteSalesInbox
        '
        Me.txtVDeleteSalesInbox.Location = New System.Drawing.Point(378, 342)
        Me.txtVDeleteSalesInbox.Name = "txtVDeleteSalesInbox"
        Me.txtVDeleteSalesInbox.Size = New System.Drawing.Size(75, 38)
        Me.txtVDeleteSalesInbox.TabIndex = 22
        Me.txtVDeleteSalesInbox.Text = "Skip"
        Me.txtVDeleteSalesInbox.UseVisualStyleBackColor = True
        '
        'txtVDateSalesInbox
        '
        Me.txtVDateSalesInbox.Location = New System.Drawing.Point(554, 38)
        Me.txtVDateSalesInbox.Mask = "00-00-0000"
        Me.txtVDateSalesInbox.Name = "txtVDateSalesInbox"
        Me.txtVDateSalesInbox.Size = New System.Drawing.Size(73, 21)
        Me.txtVDateSalesInbox.TabIndex = 21
        '
        'chkAskSalesInbox
        '
        Me.chkAskSalesInbox.AutoSize = True
        Me.chkAskSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.chkAskSalesInbox.Location = New System.Drawing.Point(249, 322)
        Me.chkAskSalesInbox.Name = "chkAskSalesInbox"
        Me.chkAskSalesInbox.Size = New System.Drawing.Size(378, 17)
        Me.chkAskSalesInbox.TabIndex = 20
        Me.chkAskSalesInbox.Text = "Don’t ask again for this party from next transaction onwards?"
        Me.chkAskSalesInbox.UseVisualStyleBackColor = False
        Me.chkAskSalesInbox.Visible = False
        '
        'GUIDSalesInbox
        '
        Me.GUIDSalesInbox.AutoSize = True
        Me.GUIDSalesInbox.Location = New System.Drawing.Point(201, 45)
        Me.GUIDSalesInbox.Name = "GUIDSalesInbox"
        Me.GUIDSalesInbox.Size = New System.Drawing.Size(0, 13)
        Me.GUIDSalesInbox.TabIndex = 16
        Me.GUIDSalesInbox.Visible = False
        '
        'lblPostTypeSalesInbox
        '
        Me.lblPostTypeSalesInbox.AutoSize = True
        Me.lblPostTypeSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblPostTypeSalesInbox.Location = New System.Drawing.Point(0, 0)
        Me.lblPostTypeSalesInbox.Name = "lblPostTypeSalesInbox"
        Me.lblPostTypeSalesInbox.Size = New System.Drawing.Size(44, 13)
        Me.lblPostTypeSalesInbox.TabIndex = 15
        Me.lblPostTypeSalesInbox.Text = "Label9"
        Me.lblPostTypeSalesInbox.Visible = False
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(610, 3)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(20, 23)
        Me.Button4.TabIndex = 14
        Me.Button4.Text = "X"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'txtPostLaterSalesInbox
        '
        Me.txtPostLaterSalesInbox.Location = New System.Drawing.Point(549, 342)
        Me.txtPostLaterSalesInbox.Name = "txtPostLaterSalesInbox"
        Me.txtPostLaterSalesInbox.Size = New System.Drawing.Size(76, 38)
        Me.txtPostLaterSalesInbox.TabIndex = 13
        Me.txtPostLaterSalesInbox.Text = "Post Later"
        Me.txtPostLaterSalesInbox.UseVisualStyleBackColor = True
        '
        'BtPostVoucherSalesInbox
        '
        Me.BtPostVoucherSalesInbox.Location = New System.Drawing.Point(456, 342)
        Me.BtPostVoucherSalesInbox.Name = "BtPostVoucherSalesInbox"
        Me.BtPostVoucherSalesInbox.Size = New System.Drawing.Size(91, 38)
        Me.BtPostVoucherSalesInbox.TabIndex = 11
        Me.BtPostVoucherSalesInbox.Text = "Post Now"
        Me.BtPostVoucherSalesInbox.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(13, 326)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Narration"
        '
        'txtNarrationSalesInbox
        '
        Me.txtNarrationSalesInbox.Location = New System.Drawing.Point(10, 342)
        Me.txtNarrationSalesInbox.Multiline = True
        Me.txtNarrationSalesInbox.Name = "txtNarrationSalesInbox"
        Me.txtNarrationSalesInbox.Size = New System.Drawing.Size(353, 38)
        Me.txtNarrationSalesInbox.TabIndex = 9
        '
        'lblVoucherTypeSalesInbox
        '
        Me.lblVoucherTypeSalesInbox.AutoSize = True
        Me.lblVoucherTypeSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblVoucherTypeSalesInbox.Location = New System.Drawing.Point(19, 45)
        Me.lblVoucherTypeSalesInbox.Name = "lblVoucherTypeSalesInbox"
        Me.lblVoucherTypeSalesInbox.Size = New System.Drawing.Size(84, 13)
        Me.lblVoucherTypeSalesInbox.TabIndex = 8
        Me.lblVoucherTypeSalesInbox.Text = "Voucher Type"
        '
        'lblPartyNameSalesInbox
        '
        Me.lblPartyNameSalesInbox.AutoSize = True
        Me.lblPartyNameSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblPartyNameSalesInbox.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPartyNameSalesInbox.Location = New System.Drawing.Point(17, 19)
        Me.lblPartyNameSalesInbox.Name = "lblPartyNameSalesInbox"
        Me.lblPartyNameSalesInbox.Size = New System.Drawing.Size(85, 14)
        Me.lblPartyNameSalesInbox.TabIndex = 1
        Me.lblPartyNameSalesInbox.Text = "Party Name"
        '
        'lblVDateSalesInbox
        '
        Me.lblVDateSalesInbox.AutoSize = True
        Me.lblVDateSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblVDateSalesInbox.Location = New System.Drawing.Point(502, 41)
        Me.lblVDateSalesInbox.Name = "lblVDateSalesInbox"
        Me.lblVDateSalesInbox.Size = New System.Drawing.Size(34, 13)
        Me.lblVDateSalesInbox.TabIndex = 0
        Me.lblVDateSalesInbox.Text = "Date"
        Me.lblVDateSalesInbox.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblVDateSalesInbox.Visible = False
        '
        'lblAlertMessage
        '
        Me.lblAlertMessage.AutoSize = True
        Me.lblAlertMessage.BackColor = System.Drawing.Color.Transparent
        Me.lblAlertMessage.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAlertMessage.Location = New System.Drawing.Point(16, 9)
        Me.lblAlertMessage.MaximumSize = New System.Drawing.Size(258, 40)
        Me.lblAlertMessage.Name = "lblAlertMessage"
        Me.lblAlertMessage.Size = New System.Drawing.Size(183, 13)
        Me.lblAlertMessage.TabIndex = 0
        Me.lblAlertMessage.Text = "New Company Add Request"
        '
        'Button9
        '
        Me.Button9.BackgroundImage = CType(resources.GetObject("Button9.BackgroundImage"), System.Drawing.Image)
        Me.Button9.Location = New System.Drawing.Point(18, 145)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(75, 23)
        Me.Button9.TabIndex = 1
        Me.Button9.Text = "Yes"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.BackgroundImage = CType(resources.GetObject("Button10.BackgroundImage"), System.Drawing.Image)
        Me.Button10.Location = New System.Drawing.Point(110, 145)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(75, 23)
        Me.Button10.TabIndex = 2
        Me.Button10.Text = "No"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.BackgroundImage = CType(resources.GetObject("Button11.BackgroundImage"), System.Drawing.Image)
        Me.Button11.Location = New System.Drawing.Point(199, 145)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(75, 23)
        Me.Button11.TabIndex = 3
        Me.Button11.Text = "Later"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'pnlAlert
        '
        Me.pnlAlert.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlAlert.Controls.Add(Me.lblCompanyName)
        Me.pnlAlert.Controls.Add(Me.Label14)
        Me.pnlAlert.Controls.Add(Me.Label13)
        Me.pnlAlert.Controls.Add(Me.Button11)
        Me.pnlAlert.Controls.Add(Me.Button10)
        Me.pnlAlert.Controls.Add(Me.Button9)
        Me.pnlAlert.Controls.Add(Me.lblAlertMessage)
        Me.pnlAlert.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAlert.Location = New System.Drawing.Point(249, 189)
        Me.pnlAlert.Name = "pnlAlert"
        Me.pnlAlert.Size = New System.Drawing.Size(451, 177)
        Me.pnlAlert.TabIndex = 48
        Me.pnlAlert.Visible = False
        '
        'lblCompanyName
        '
        Me.lblCompanyName.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompanyName.Location = New System.Drawing.Point(19, 48)
        Me.lblCompanyName.Name = "lblCompanyName"
        Me.lblCompanyName.Size = New System.Drawing.Size(256, 21)
        Me.lblCompanyName.TabIndex = 6
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(18, 79)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(335, 52)
        Me.Label14.TabIndex = 5
        Me.Label14.Text = "Please ensure that partyname should match exactly with " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ledgername in company." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Would you like to add ?"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(19, 28)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(49, 13)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "From : "
        '
        'pnlVoucherInbox
        '
        Me.pnlVoucherInbox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlVoucherInbox.Controls.Add(Me.lblmasteridInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.txtVDeleteInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.txtVdateInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.chkAskInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.cmbBankInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.lblBankInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.GUIDInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.lblPostTypeInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.Button2)
        Me.pnlVoucherInbox.Controls.Add(Me.txtPostLaterInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.BtPostVoucherInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.lblNarrationInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.txtNarrationInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.lblVoucherTypeInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.LvVoucherDetailInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.lblPartyNameInbox)
        Me.pnlVoucherInbox.Controls.Add(Me.lblVDateInbox)
        Me.pnlVoucherInbox.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlVoucherInbox.Location = New System.Drawing.Point(200, 100)
        Me.pnlVoucherInbox.Name = "pnlVoucherInbox"
        Me.pnlVoucherInbox.Size = New System.Drawing.Size(479, 326)
        Me.pnlVoucherInbox.TabIndex = 49
        Me.pnlVoucherInbox.Visible = False
        '
        'lblmasteridInbox
        '
        Me.lblmasteridInbox.AutoSize = True
        Me.lblmasteridInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblmasteridInbox.Location = New System.Drawing.Point(225, 52)
        Me.lblmasteridInbox.Name = "lblmasteridInbox"
        Me.lblmasteridInbox.Size = New System.Drawing.Size(57, 13)
        Me.lblmasteridInbox.TabIndex = 23
        Me.lblmasteridInbox.Text = "masterid"
        Me.lblmasteridInbox.Visible = False
        '
        'txtVDeleteInbox
        '
        Me.txtVDeleteInbox.Location = New System.Drawing.Point(244, 279)
        Me.txtVDeleteInbox.Name = "txtVDeleteInbox"
        Me.txtVDeleteInbox.Size = New System.Drawing.Size(70, 38)
        Me.txtVDeleteInbox.TabIndex = 22
        Me.txtVDeleteInbox.Text = "Skip"
        Me.txtVDeleteInbox.UseVisualStyleBackColor = True
        '
        'txtVdateInbox
        '
        Me.txtVdateInbox.Location = New System.Drawing.Point(394, 42)
        Me.txtVdateInbox.Mask = "00-00-0000"
        Me.txtVdateInbox.Name = "txtVdateInbox"
        Me.txtVdateInbox.Size = New System.Drawing.Size(73, 21)
        Me.txtVdateInbox.TabIndex = 21
        Me.txtVdateInbox.ValidatingType = GetType(Date)
        '
        'chkAskInbox
        '
        Me.chkAskInbox.AutoSize = True
        Me.chkAskInbox.BackColor = System.Drawing.Color.Transparent
        Me.chkAskInbox.Location = New System.Drawing.Point(95, 259)
        Me.chkAskInbox.Name = "chkAskInbox"
        Me.chkAskInbox.Size = New System.Drawing.Size(378, 17)
        Me.chkAskInbox.TabIndex = 20
        Me.chkAskInbox.Text = "Don’t ask again for this party from next transaction onwards?"
        Me.chkAskInbox.UseVisualStyleBackColor = False
        Me.chkAskInbox.Visible = False
        '
        'cmbBankInbox
        '
        Me.cmbBankInbox.FormattingEnabled = True
        Me.cmbBankInbox.Location = New System.Drawing.Point(149, 234)
        Me.cmbBankInbox.Name = "cmbBankInbox"
        Me.cmbBankInbox.Size = New System.Drawing.Size(321, 21)
        Me.cmbBankInbox.TabIndex = 19
        '
        'lblBankInbox
        '
        Me.lblBankInbox.AutoSize = True
        Me.lblBankInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblBankInbox.Location = New System.Drawing.Point(19, 237)
        Me.lblBankInbox.Name = "lblBankInbox"
        Me.lblBankInbox.Size = New System.Drawing.Size(129, 13)
        Me.lblBankInbox.TabIndex = 18
        Me.lblBankInbox.Text = "Select Bank for Debit"
        '
        'GUIDInbox
        '
        Me.GUIDInbox.AutoSize = True
        Me.GUIDInbox.Location = New System.Drawing.Point(201, 45)
        Me.GUIDInbox.Name = "GUIDInbox"
        Me.GUIDInbox.Size = New System.Drawing.Size(0, 13)
        Me.GUIDInbox.TabIndex = 16
        Me.GUIDInbox.Visible = False
        '
        'lblPostTypeInbox
        '
        Me.lblPostTypeInbox.AutoSize = True
        Me.lblPostTypeInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblPostTypeInbox.Location = New System.Drawing.Point(0, 0)
        Me.lblPostTypeInbox.Name = "lblPostTypeInbox"
        Me.lblPostTypeInbox.Size = New System.Drawing.Size(44, 13)
        Me.lblPostTypeInbox.TabIndex = 15
        Me.lblPostTypeInbox.Text = "Label9"
        Me.lblPostTypeInbox.Visible = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(454, 3)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(20, 23)
        Me.Button2.TabIndex = 14
        Me.Button2.Text = "X"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'txtPostLaterInbox
        '
        Me.txtPostLaterInbox.Location = New System.Drawing.Point(394, 279)
        Me.txtPostLaterInbox.Name = "txtPostLaterInbox"
        Me.txtPostLaterInbox.Size = New System.Drawing.Size(76, 38)
        Me.txtPostLaterInbox.TabIndex = 13
        Me.txtPostLaterInbox.Text = "Post Later"
        Me.txtPostLaterInbox.UseVisualStyleBackColor = True
        '
        'BtPostVoucherInbox
        '
        Me.BtPostVoucherInbox.Location = New System.Drawing.Point(322, 279)
        Me.BtPostVoucherInbox.Name = "BtPostVoucherInbox"
        Me.BtPostVoucherInbox.Size = New System.Drawing.Size(67, 38)
        Me.BtPostVoucherInbox.TabIndex = 11
        Me.BtPostVoucherInbox.Text = "Post Now"
        Me.BtPostVoucherInbox.UseVisualStyleBackColor = True
        '
        'lblNarrationInbox
        '
        Me.lblNarrationInbox.AutoSize = True
        Me.lblNarrationInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblNarrationInbox.Location = New System.Drawing.Point(16, 263)
        Me.lblNarrationInbox.Name = "lblNarrationInbox"
        Me.lblNarrationInbox.Size = New System.Drawing.Size(60, 13)
        Me.lblNarrationInbox.TabIndex = 10
        Me.lblNarrationInbox.Text = "Narration"
        '
        'txtNarrationInbox
        '
        Me.txtNarrationInbox.Location = New System.Drawing.Point(19, 279)
        Me.txtNarrationInbox.Multiline = True
        Me.txtNarrationInbox.Name = "txtNarrationInbox"
        Me.txtNarrationInbox.Size = New System.Drawing.Size(219, 38)
        Me.txtNarrationInbox.TabIndex = 9
        '
        'lblVoucherTypeInbox
        '
        Me.lblVoucherTypeInbox.AutoSize = True
        Me.lblVoucherTypeInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblVoucherTypeInbox.Location = New System.Drawing.Point(19, 45)
        Me.lblVoucherTypeInbox.Name = "lblVoucherTypeInbox"
        Me.lblVoucherTypeInbox.Size = New System.Drawing.Size(84, 13)
        Me.lblVoucherTypeInbox.TabIndex = 8
        Me.lblVoucherTypeInbox.Text = "Voucher Type"
        '
        'LvVoucherDetailInbox
        '
        Me.LvVoucherDetailInbox.FullRowSelect = True
        Me.LvVoucherDetailInbox.Location = New System.Drawing.Point(19, 72)
        Me.LvVoucherDetailInbox.Name = "LvVoucherDetailInbox"
        Me.LvVoucherDetailInbox.Size = New System.Drawing.Size(451, 156)
        Me.LvVoucherDetailInbox.TabIndex = 7
        Me.LvVoucherDetailInbox.UseCompatibleStateImageBehavior = False
        '
        'lblPartyNameInbox
        '
        Me.lblPartyNameInbox.AutoSize = True
        Me.lblPartyNameInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblPartyNameInbox.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPartyNameInbox.Location = New System.Drawing.Point(17, 19)
        Me.lblPartyNameInbox.Name = "lblPartyNameInbox"
        Me.lblPartyNameInbox.Size = New System.Drawing.Size(85, 14)
        Me.lblPartyNameInbox.TabIndex = 1
        Me.lblPartyNameInbox.Text = "Party Name"
        '
        'lblVDateInbox
        '
        Me.lblVDateInbox.AutoSize = True
        Me.lblVDateInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblVDateInbox.Location = New System.Drawing.Point(342, 45)
        Me.lblVDateInbox.Name = "lblVDateInbox"
        Me.lblVDateInbox.Size = New System.Drawing.Size(34, 13)
        Me.lblVDateInbox.TabIndex = 0
        Me.lblVDateInbox.Text = "Date"
        Me.lblVDateInbox.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblVDateInbox.Visible = False
        '
        'PnlUpdateServer
        '
        Me.PnlUpdateServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlUpdateServer.Controls.Add(Me.Button16)
        Me.PnlUpdateServer.Controls.Add(Me.cmbISDCode)
        Me.PnlUpdateServer.Controls.Add(Me.TxtMobileNo)
        Me.PnlUpdateServer.Controls.Add(Me.Label22)
        Me.PnlUpdateServer.Controls.Add(Me.Button15)
        Me.PnlUpdateServer.Controls.Add(Me.txtNewPort)
        Me.PnlUpdateServer.Controls.Add(Me.Label19)
        Me.PnlUpdateServer.Controls.Add(Me.txtNewIp)
        Me.PnlUpdateServer.Controls.Add(Me.Label16)
        Me.PnlUpdateServer.Controls.Add(Me.Label17)
        Me.PnlUpdateServer.Controls.Add(Me.Button12)
        Me.PnlUpdateServer.Controls.Add(Me.Button13)
        Me.PnlUpdateServer.Controls.Add(Me.btTallyServerUpdate)
        Me.PnlUpdateServer.Controls.Add(Me.Label18)
        Me.PnlUpdateServer.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PnlUpdateServer.Location = New System.Drawing.Point(225, 185)
        Me.PnlUpdateServer.Name = "PnlUpdateServer"
        Me.PnlUpdateServer.Size = New System.Drawing.Size(451, 197)
        Me.PnlUpdateServer.TabIndex = 50
        Me.PnlUpdateServer.Visible = False
        '
        'Button16
        '
        Me.Button16.BackgroundImage = CType(resources.GetObject("Button16.BackgroundImage"), System.Drawing.Image)
        Me.Button16.Location = New System.Drawing.Point(170, 41)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(81, 23)
        Me.Button16.TabIndex = 71
        Me.Button16.Text = "Update"
        Me.Button16.UseVisualStyleBackColor = True
        '
        'cmbISDCode
        '
        Me.cmbISDCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbISDCode.FormattingEnabled = True
        Me.cmbISDCode.ItemHeight = 13
        Me.cmbISDCode.Items.AddRange(New Object() {"+91"})
        Me.cmbISDCode.Location = New System.Drawing.Point(18, 42)
        Me.cmbISDCode.Name = "cmbISDCode"
        Me.cmbISDCode.Size = New System.Drawing.Size(51, 21)
        Me.cmbISDCode.TabIndex = 70
        '
        'TxtMobileNo
        '
        Me.TxtMobileNo.Location = New System.Drawing.Point(74, 42)
        Me.TxtMobileNo.MaxLength = 10
        Me.TxtMobileNo.Name = "TxtMobileNo"
        Me.TxtMobileNo.Size = New System.Drawing.Size(91, 21)
        Me.TxtMobileNo.TabIndex = 69
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.BackColor = System.Drawing.Color.Transparent
        Me.Label22.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(16, 9)
        Me.Label22.MaximumSize = New System.Drawing.Size(258, 40)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(214, 26)
        Me.Label22.TabIndex = 16
        Me.Label22.Text = "Update Company Mobile No (To Receive Notifications)"
        '
        'Button15
        '
        Me.Button15.Location = New System.Drawing.Point(429, 0)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(20, 23)
        Me.Button15.TabIndex = 15
        Me.Button15.Text = "X"
        Me.Button15.UseVisualStyleBackColor = True
        '
        'txtNewPort
        '
        Me.txtNewPort.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNewPort.Location = New System.Drawing.Point(239, 107)
        Me.txtNewPort.Name = "txtNewPort"
        Me.txtNewPort.Size = New System.Drawing.Size(46, 21)
        Me.txtNewPort.TabIndex = 8
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(198, 111)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(43, 13)
        Me.Label19.TabIndex = 7
        Me.Label19.Text = "Port : "
        '
        'txtNewIp
        '
        Me.txtNewIp.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNewIp.Location = New System.Drawing.Point(99, 107)
        Me.txtNewIp.Name = "txtNewIp"
        Me.txtNewIp.Size = New System.Drawing.Size(88, 21)
        Me.txtNewIp.TabIndex = 6
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.Red
        Me.Label16.Location = New System.Drawing.Point(18, 139)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(293, 13)
        Me.Label16.TabIndex = 5
        Me.Label16.Text = "Please ensure that Tally Server is running ?"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(19, 111)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(82, 13)
        Me.Label17.TabIndex = 4
        Me.Label17.Text = "Ip Address : "
        '
        'Button12
        '
        Me.Button12.BackgroundImage = CType(resources.GetObject("Button12.BackgroundImage"), System.Drawing.Image)
        Me.Button12.Location = New System.Drawing.Point(294, 106)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(50, 23)
        Me.Button12.TabIndex = 3
        Me.Button12.Text = "Test"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Button13
        '
        Me.Button13.BackgroundImage = CType(resources.GetObject("Button13.BackgroundImage"), System.Drawing.Image)
        Me.Button13.Location = New System.Drawing.Point(110, 162)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(75, 23)
        Me.Button13.TabIndex = 2
        Me.Button13.Text = "No"
        Me.Button13.UseVisualStyleBackColor = True
        '
        'btTallyServerUpdate
        '
        Me.btTallyServerUpdate.BackgroundImage = CType(resources.GetObject("btTallyServerUpdate.BackgroundImage"), System.Drawing.Image)
        Me.btTallyServerUpdate.Location = New System.Drawing.Point(18, 162)
        Me.btTallyServerUpdate.Name = "btTallyServerUpdate"
        Me.btTallyServerUpdate.Size = New System.Drawing.Size(75, 23)
        Me.btTallyServerUpdate.TabIndex = 1
        Me.btTallyServerUpdate.Text = "Yes"
        Me.btTallyServerUpdate.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(16, 76)
        Me.Label18.MaximumSize = New System.Drawing.Size(258, 40)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(196, 13)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Update Tally Server Location"
        '
        'pnlLedgerPeriod
        '
        Me.pnlLedgerPeriod.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLedgerPeriod.Controls.Add(Me.Button20)
        Me.pnlLedgerPeriod.Controls.Add(Me.Button17)
        Me.pnlLedgerPeriod.Controls.Add(Me.Label25)
        Me.pnlLedgerPeriod.Controls.Add(Me.Label23)
        Me.pnlLedgerPeriod.Controls.Add(Me.txtToLedgerDate)
        Me.pnlLedgerPeriod.Controls.Add(Me.txtFrmLedgerDate)
        Me.pnlLedgerPeriod.Controls.Add(Me.Label24)
        Me.pnlLedgerPeriod.Controls.Add(Me.Button18)
        Me.pnlLedgerPeriod.Controls.Add(Me.Button19)
        Me.pnlLedgerPeriod.Controls.Add(Me.lblHead)
        Me.pnlLedgerPeriod.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlLedgerPeriod.Location = New System.Drawing.Point(267, 214)
        Me.pnlLedgerPeriod.Name = "pnlLedgerPeriod"
        Me.pnlLedgerPeriod.Size = New System.Drawing.Size(335, 113)
        Me.pnlLedgerPeriod.TabIndex = 51
        Me.pnlLedgerPeriod.Visible = False
        '
        'Button20
        '
        Me.Button20.BackgroundImage = CType(resources.GetObject("Button20.BackgroundImage"), System.Drawing.Image)
        Me.Button20.Location = New System.Drawing.Point(217, 83)
        Me.Button20.Name = "Button20"
        Me.Button20.Size = New System.Drawing.Size(108, 23)
        Me.Button20.TabIndex = 27
        Me.Button20.Text = "Send to Party"
        Me.Button20.UseVisualStyleBackColor = True
        Me.Button20.Visible = False
        '
        'Button17
        '
        Me.Button17.BackgroundImage = CType(resources.GetObject("Button17.BackgroundImage"), System.Drawing.Image)
        Me.Button17.Location = New System.Drawing.Point(97, 83)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(116, 23)
        Me.Button17.TabIndex = 26
        Me.Button17.Text = "Export to Excel"
        Me.Button17.UseVisualStyleBackColor = True
        Me.Button17.Visible = False
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.BackColor = System.Drawing.Color.Transparent
        Me.Label25.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(14, 4)
        Me.Label25.MaximumSize = New System.Drawing.Size(258, 40)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(165, 13)
        Me.Label25.TabIndex = 25
        Me.Label25.Text = "Ledger Display && Export"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(162, 51)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(33, 13)
        Me.Label23.TabIndex = 24
        Me.Label23.Text = "To : "
        '
        'txtToLedgerDate
        '
        Me.txtToLedgerDate.Location = New System.Drawing.Point(199, 47)
        Me.txtToLedgerDate.Mask = "00-00-0000"
        Me.txtToLedgerDate.Name = "txtToLedgerDate"
        Me.txtToLedgerDate.Size = New System.Drawing.Size(69, 21)
        Me.txtToLedgerDate.TabIndex = 23
        '
        'txtFrmLedgerDate
        '
        Me.txtFrmLedgerDate.Location = New System.Drawing.Point(67, 47)
        Me.txtFrmLedgerDate.Mask = "00-00-0000"
        Me.txtFrmLedgerDate.Name = "txtFrmLedgerDate"
        Me.txtFrmLedgerDate.Size = New System.Drawing.Size(73, 21)
        Me.txtFrmLedgerDate.TabIndex = 22
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(19, 51)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(49, 13)
        Me.Label24.TabIndex = 4
        Me.Label24.Text = "From : "
        '
        'Button18
        '
        Me.Button18.BackgroundImage = CType(resources.GetObject("Button18.BackgroundImage"), System.Drawing.Image)
        Me.Button18.Location = New System.Drawing.Point(294, 2)
        Me.Button18.Name = "Button18"
        Me.Button18.Size = New System.Drawing.Size(35, 23)
        Me.Button18.TabIndex = 2
        Me.Button18.Text = "&X"
        Me.Button18.UseVisualStyleBackColor = True
        '
        'Button19
        '
        Me.Button19.BackgroundImage = CType(resources.GetObject("Button19.BackgroundImage"), System.Drawing.Image)
        Me.Button19.Location = New System.Drawing.Point(18, 83)
        Me.Button19.Name = "Button19"
        Me.Button19.Size = New System.Drawing.Size(75, 23)
        Me.Button19.TabIndex = 24
        Me.Button19.Text = "Display"
        Me.Button19.UseVisualStyleBackColor = True
        '
        'lblHead
        '
        Me.lblHead.AutoSize = True
        Me.lblHead.BackColor = System.Drawing.Color.Transparent
        Me.lblHead.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHead.Location = New System.Drawing.Point(16, 26)
        Me.lblHead.MaximumSize = New System.Drawing.Size(258, 40)
        Me.lblHead.Name = "lblHead"
        Me.lblHead.Size = New System.Drawing.Size(128, 13)
        Me.lblHead.TabIndex = 0
        Me.lblHead.Text = "Enter Date Range :"
        '
        'FrmTally
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 600)
        Me.Controls.Add(Me.pnlLedgerPeriod)
        Me.Controls.Add(Me.pnlAlert)
        Me.Controls.Add(Me.pnlVoucherInbox)
        Me.Controls.Add(Me.PnlUpdateServer)
        Me.Controls.Add(Me.pnlVoucher)
        Me.Controls.Add(Me.pnlSalesInbox)
        Me.Controls.Add(Me.pnlSales)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.pnlBorder)
        Me.Controls.Add(Me.txtIpAdd)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtPwd)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FrmTally"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "ElmeTro"
        Me.pnlBorder.ResumeLayout(False)
        Me.pnlBorder.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.tbNotification.ResumeLayout(False)
        Me.tbLedgerDetail.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.tbPending.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.tbSalesOutbox.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.tbSent.ResumeLayout(False)
        Me.tbInbox.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.tbMessage.ResumeLayout(False)
        Me.pnlInboxMessage.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.pnlSendMessage.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.pnlFriendList.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.pnlVoucher.ResumeLayout(False)
        Me.pnlVoucher.PerformLayout()
        Me.pnlSales.ResumeLayout(False)
        Me.pnlSales.PerformLayout()
        Me.pnlSalesInbox.ResumeLayout(False)
        Me.pnlSalesInbox.PerformLayout()
        Me.pnlAlert.ResumeLayout(False)
        Me.pnlAlert.PerformLayout()
        Me.pnlVoucherInbox.ResumeLayout(False)
        Me.pnlVoucherInbox.PerformLayout()
        Me.PnlUpdateServer.ResumeLayout(False)
        Me.PnlUpdateServer.PerformLayout()
        Me.pnlLedgerPeriod.ResumeLayout(False)
        Me.pnlLedgerPeriod.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
