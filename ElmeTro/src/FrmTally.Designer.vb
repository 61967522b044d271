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
        Me.Label27 = New System.Windows.Forms.Label
        Me.txtPaymentVoucherDays = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.BtnReceiptExcel = New System.Windows.Forms.Button
        Me.BtnPaymentExcel = New System.Windows.Forms.Button
        Me.ChkStopPaymentVoucher = New System.Windows.Forms.CheckBox
        Me.tbSalesOutbox = New System.Windows.Forms.TabPage
        Me.LvSalesOutBox = New System.Windows.Forms.ListView
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.btSaleReport = New System.Windows.Forms.Button
        Me.txtToVoucherDate = New System.Windows.Forms.DateTimePicker
        Me.Label41 = New System.Windows.Forms.Label
        Me.Label40 = New System.Windows.Forms.Label
        Me.ChkBatchIMEI = New System.Windows.Forms.CheckBox
        Me.btZedViewReport = New System.Windows.Forms.Button
        Me.btConfigVouchersZedSales = New System.Windows.Forms.Button
        Me.Label31 = New System.Windows.Forms.Label
        Me.txtVoucherDate = New System.Windows.Forms.DateTimePicker
        Me.btFetchVoucher = New System.Windows.Forms.Button
        Me.btAlterInvoice = New System.Windows.Forms.Button
        Me.Button23 = New System.Windows.Forms.Button
        Me.Label28 = New System.Windows.Forms.Label
        Me.txtSalesVoucherDays = New System.Windows.Forms.TextBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.BtnPurchaseExcel = New System.Windows.Forms.Button
        Me.BtnSalesExcel = New System.Windows.Forms.Button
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
        Me.pnlLoading = New System.Windows.Forms.Panel
        Me.lblLoading = New System.Windows.Forms.Label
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
        Me.PicLogoZenbenor = New System.Windows.Forms.PictureBox
        Me.lblTallyVersion = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.pnlVoucher = New System.Windows.Forms.Panel
        Me.LvVoucherDetail = New System.Windows.Forms.ListView
        Me.Panel18 = New System.Windows.Forms.Panel
        Me.txtVdate = New System.Windows.Forms.MaskedTextBox
        Me.lblPostType = New System.Windows.Forms.Label
        Me.Button3 = New System.Windows.Forms.Button
        Me.lblVoucherType = New System.Windows.Forms.Label
        Me.lblPartyName = New System.Windows.Forms.Label
        Me.lblVDate = New System.Windows.Forms.Label
        Me.Panel17 = New System.Windows.Forms.Panel
        Me.chkAsk = New System.Windows.Forms.CheckBox
        Me.cmbBank = New System.Windows.Forms.ComboBox
        Me.lblBank = New System.Windows.Forms.Label
        Me.lblNarration = New System.Windows.Forms.Label
        Me.Panel15 = New System.Windows.Forms.Panel
        Me.txtNarration = New System.Windows.Forms.TextBox
        Me.txtVDelete = New System.Windows.Forms.Button
        Me.txtPostLater = New System.Windows.Forms.Button
        Me.BtPostVoucher = New System.Windows.Forms.Button
        Me.lblmasterid = New System.Windows.Forms.Label
        Me.GUID = New System.Windows.Forms.Label
        Me.pnlSales = New System.Windows.Forms.Panel
        Me.Panel12 = New System.Windows.Forms.Panel
        Me.lvZedSaleFinalQty = New System.Windows.Forms.ListBox
        Me.LvVoucherDetailSales = New System.Windows.Forms.ListView
        Me.LvZedSalesOutbox = New System.Windows.Forms.ListView
        Me.Panel13 = New System.Windows.Forms.Panel
        Me.ChkMatchQtyZed = New System.Windows.Forms.CheckBox
        Me.Button30 = New System.Windows.Forms.Button
        Me.BtPostVoucherSales = New System.Windows.Forms.Button
        Me.ChkZedSalesPost = New System.Windows.Forms.CheckBox
        Me.lblNetAmount = New System.Windows.Forms.Label
        Me.txtVDeleteSales = New System.Windows.Forms.Button
        Me.chkAskSales = New System.Windows.Forms.CheckBox
        Me.txtPostLaterSales = New System.Windows.Forms.Button
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtNarrationSales = New System.Windows.Forms.TextBox
        Me.Panel10 = New System.Windows.Forms.Panel
        Me.Label45 = New System.Windows.Forms.Label
        Me.txtVoucherNumberSalesOutbox = New System.Windows.Forms.TextBox
        Me.Panel14 = New System.Windows.Forms.Panel
        Me.Button25 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.lblZedSalePartyName = New System.Windows.Forms.Label
        Me.lblVoucherNumberSalesOutbox = New System.Windows.Forms.Label
        Me.lblZedSaleToCode = New System.Windows.Forms.Label
        Me.txtZedSaleToCode = New System.Windows.Forms.TextBox
        Me.lblItemDescSalesOutbox = New System.Windows.Forms.Label
        Me.lblGodownNameSalesOutbox = New System.Windows.Forms.Label
        Me.lblBatchNameSalesOutbox = New System.Windows.Forms.Label
        Me.lblItemAmountSalesOutbox = New System.Windows.Forms.Label
        Me.lblTaxParentOutbox = New System.Windows.Forms.Label
        Me.lblTaxAmountOutbox = New System.Windows.Forms.Label
        Me.lblTaxRateOutbox = New System.Windows.Forms.Label
        Me.lblTaxNameOutBox = New System.Windows.Forms.Label
        Me.lblUnitOutbox = New System.Windows.Forms.Label
        Me.lblRateOutbox = New System.Windows.Forms.Label
        Me.lblQtyOutbox = New System.Windows.Forms.Label
        Me.lblItemOutbox = New System.Windows.Forms.Label
        Me.txtVDateSales = New System.Windows.Forms.MaskedTextBox
        Me.GUIDSales = New System.Windows.Forms.Label
        Me.lblPostTypeSales = New System.Windows.Forms.Label
        Me.lblVoucherTypeSales = New System.Windows.Forms.Label
        Me.lblPartyNameSales = New System.Windows.Forms.Label
        Me.lblVDateSales = New System.Windows.Forms.Label
        Me.lblmasteridsales = New System.Windows.Forms.Label
        Me.pnlSalesInbox = New System.Windows.Forms.Panel
        Me.Panel25 = New System.Windows.Forms.Panel
        Me.LvVoucherDetailSalesInbox = New FlexCell.Grid
        Me.Panel24 = New System.Windows.Forms.Panel
        Me.ChkBatchToItemDesc = New System.Windows.Forms.CheckBox
        Me.ChkItemDescConvertBatch = New System.Windows.Forms.CheckBox
        Me.lblNetAmountInbox = New System.Windows.Forms.Label
        Me.txtVDeleteSalesInbox = New System.Windows.Forms.Button
        Me.chkAskSalesInbox = New System.Windows.Forms.CheckBox
        Me.txtPostLaterSalesInbox = New System.Windows.Forms.Button
        Me.BtPostVoucherSalesInbox = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtNarrationSalesInbox = New System.Windows.Forms.TextBox
        Me.Panel23 = New System.Windows.Forms.Panel
        Me.Button36 = New System.Windows.Forms.Button
        Me.ChkMultiplePurchaseLedger = New System.Windows.Forms.CheckBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.cmbGodownNameInbox = New System.Windows.Forms.ComboBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.CmbPurchaseLedger = New System.Windows.Forms.ComboBox
        Me.cmbVoucherTypePurchase = New System.Windows.Forms.ComboBox
        Me.lblItemDescSalesInbox = New System.Windows.Forms.Label
        Me.lblGodownNameSalesInbox = New System.Windows.Forms.Label
        Me.lblBatchNameSalesInbox = New System.Windows.Forms.Label
        Me.lblItemAmountSalesInbox = New System.Windows.Forms.Label
        Me.lblTaxParentInbox = New System.Windows.Forms.Label
        Me.lblTaxAmountInbox = New System.Windows.Forms.Label
        Me.lblTaxRateInbox = New System.Windows.Forms.Label
        Me.lblTaxNameInbox = New System.Windows.Forms.Label
        Me.lblUnitInbox = New System.Windows.Forms.Label
        Me.lblRateInbox = New System.Windows.Forms.Label
        Me.lblQtyInbox = New System.Windows.Forms.Label
        Me.lblItemInbox = New System.Windows.Forms.Label
        Me.txtVDateSalesInbox = New System.Windows.Forms.MaskedTextBox
        Me.GUIDSalesInbox = New System.Windows.Forms.Label
        Me.lblPostTypeSalesInbox = New System.Windows.Forms.Label
        Me.Button4 = New System.Windows.Forms.Button
        Me.lblVoucherTypeSalesInbox = New System.Windows.Forms.Label
        Me.lblPartyNameSalesInbox = New System.Windows.Forms.Label
        Me.lblVDateSalesInbox = New System.Windows.Forms.Label
        Me.lblmasteridsalesInbox = New System.Windows.Forms.Label
        Me.lblAlertMessage = New System.Windows.Forms.Label
        Me.Button9 = New System.Windows.Forms.Button
        Me.Button10 = New System.Windows.Forms.Button
        Me.Button11 = New System.Windows.Forms.Button
        Me.pnlAlert = New System.Windows.Forms.Panel
        Me.lblCompanyName = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.pnlVoucherInbox = New System.Windows.Forms.Panel
        Me.Button32 = New System.Windows.Forms.Button
        Me.PnlRejectStatus = New System.Windows.Forms.Panel
        Me.txtRejectReason = New System.Windows.Forms.TextBox
        Me.Panel19 = New System.Windows.Forms.Panel
        Me.txtVDeleteInbox = New System.Windows.Forms.Button
        Me.Button33 = New System.Windows.Forms.Button
        Me.lblmasteridInbox = New System.Windows.Forms.Label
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
        Me.btUpdateCompName = New System.Windows.Forms.Button
        Me.txtCompName = New System.Windows.Forms.TextBox
        Me.Label49 = New System.Windows.Forms.Label
        Me.lblCurrentMobileNo = New System.Windows.Forms.Label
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
        Me.cmbLedgerName = New System.Windows.Forms.ComboBox
        Me.btSelectLedger = New System.Windows.Forms.Button
        Me.Label44 = New System.Windows.Forms.Label
        Me.BtSendStatement = New System.Windows.Forms.Button
        Me.BtSendStatmentRequest = New System.Windows.Forms.Button
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.txtToLedgerDate = New System.Windows.Forms.MaskedTextBox
        Me.txtFrmLedgerDate = New System.Windows.Forms.MaskedTextBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.Button18 = New System.Windows.Forms.Button
        Me.BtLedgerDisplay = New System.Windows.Forms.Button
        Me.lblHead = New System.Windows.Forms.Label
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.pnlImg = New System.Windows.Forms.Panel
        Me.Panel21 = New System.Windows.Forms.Panel
        Me.cmbExpInboxGroupHead = New System.Windows.Forms.ComboBox
        Me.Button21 = New System.Windows.Forms.Button
        Me.Button35 = New System.Windows.Forms.Button
        Me.txtExpInboxAmount = New System.Windows.Forms.TextBox
        Me.cmbExpInboxLedgerName = New System.Windows.Forms.ComboBox
        Me.Label48 = New System.Windows.Forms.Label
        Me.Label47 = New System.Windows.Forms.Label
        Me.Label46 = New System.Windows.Forms.Label
        Me.Panel20 = New System.Windows.Forms.Panel
        Me.pnlpicProof = New System.Windows.Forms.Panel
        Me.picProof = New System.Windows.Forms.PictureBox
        Me.LvExpImageList = New System.Windows.Forms.ListView
        Me.Panel22 = New System.Windows.Forms.Panel
        Me.Button34 = New System.Windows.Forms.Button
        Me.Button22 = New System.Windows.Forms.Button
        Me.lblLoadImg = New System.Windows.Forms.Label
        Me.PnlZedSalesLogin = New System.Windows.Forms.Panel
        Me.txtZedSaleCode = New System.Windows.Forms.TextBox
        Me.lblRdsCode = New System.Windows.Forms.Label
        Me.BtZedZenbenorClose = New System.Windows.Forms.Button
        Me.BtZedZenbenor = New System.Windows.Forms.Button
        Me.txtZedSalesPWD = New System.Windows.Forms.TextBox
        Me.lblZedSalesPWD = New System.Windows.Forms.Label
        Me.txtZedSalesUerID = New System.Windows.Forms.TextBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.PnlVoucherTypeUpdate = New System.Windows.Forms.Panel
        Me.lblVoucherTypeString = New System.Windows.Forms.Label
        Me.LvVoucherTypeList = New System.Windows.Forms.ListView
        Me.Label43 = New System.Windows.Forms.Label
        Me.Button26 = New System.Windows.Forms.Button
        Me.Label32 = New System.Windows.Forms.Label
        Me.cmbSaleType = New System.Windows.Forms.ComboBox
        Me.lvVoucherType = New System.Windows.Forms.ListBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.btUpdateVtype = New System.Windows.Forms.Button
        Me.PnlZedReport = New System.Windows.Forms.Panel
        Me.gvZedItemDetail = New FlexCell.Grid
        Me.Panel11 = New System.Windows.Forms.Panel
        Me.Button19 = New System.Windows.Forms.Button
        Me.btExportPendingIMEi = New System.Windows.Forms.Button
        Me.Button31 = New System.Windows.Forms.Button
        Me.Button29 = New System.Windows.Forms.Button
        Me.Label39 = New System.Windows.Forms.Label
        Me.Button28 = New System.Windows.Forms.Button
        Me.txtImeiNosVerify = New System.Windows.Forms.TextBox
        Me.Button27 = New System.Windows.Forms.Button
        Me.btZedSearch = New System.Windows.Forms.Button
        Me.Label38 = New System.Windows.Forms.Label
        Me.txtZedInvoiceNo = New System.Windows.Forms.TextBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.dtZedToDate = New System.Windows.Forms.DateTimePicker
        Me.Label36 = New System.Windows.Forms.Label
        Me.dtZedFromDate = New System.Windows.Forms.DateTimePicker
        Me.pnlAccountStatement = New System.Windows.Forms.Panel
        Me.gvAccountStatement = New FlexCell.Grid
        Me.Panel16 = New System.Windows.Forms.Panel
        Me.btExportStatementExcel = New System.Windows.Forms.Button
        Me.lblAccountStatement = New System.Windows.Forms.Label
        Me.Button24 = New System.Windows.Forms.Button
        Me.pnlSaleReport = New System.Windows.Forms.Panel
        Me.Button20 = New System.Windows.Forms.Button
        Me.Button17 = New System.Windows.Forms.Button
        Me.gvSaleReport = New FlexCell.Grid
        Me.Label42 = New System.Windows.Forms.Label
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
        Me.pnlLoading.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.pnlFooter.SuspendLayout()
        CType(Me.PicLogoZenbenor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlVoucher.SuspendLayout()
        Me.Panel18.SuspendLayout()
        Me.Panel17.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.pnlSales.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.pnlSalesInbox.SuspendLayout()
        Me.Panel25.SuspendLayout()
        Me.Panel24.SuspendLayout()
        Me.Panel23.SuspendLayout()
        Me.pnlAlert.SuspendLayout()
        Me.pnlVoucherInbox.SuspendLayout()
        Me.PnlRejectStatus.SuspendLayout()
        Me.Panel19.SuspendLayout()
        Me.PnlUpdateServer.SuspendLayout()
        Me.pnlLedgerPeriod.SuspendLayout()
        Me.pnlImg.SuspendLayout()
        Me.Panel21.SuspendLayout()
        Me.Panel20.SuspendLayout()
        Me.pnlpicProof.SuspendLayout()
        CType(Me.picProof, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel22.SuspendLayout()
        Me.PnlZedSalesLogin.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlVoucherTypeUpdate.SuspendLayout()
        Me.PnlZedReport.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.pnlAccountStatement.SuspendLayout()
        Me.Panel16.SuspendLayout()
        Me.pnlSaleReport.SuspendLayout()
        Me.SuspendLayout()
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(465, 217)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(0, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        'txtPwd
        Me.txtPwd.Location = New System.Drawing.Point(271, 37)
        Me.txtPwd.Name = "txtPwd"
        Me.txtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPwd.Size = New System.Drawing.Size(49, 20)
        Me.txtPwd.TabIndex = 11
        Me.txtPwd.Text = "123456"
        Me.txtPwd.Visible = False
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(216, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(53, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Password"
        Me.Label5.Visible = False
        'txtIpAdd
        Me.txtIpAdd.Location = New System.Drawing.Point(331, 38)
        Me.txtIpAdd.Name = "txtIpAdd"
        Me.txtIpAdd.Size = New System.Drawing.Size(65, 20)
        Me.txtIpAdd.TabIndex = 21
        Me.txtIpAdd.Text = "127.0.01"
        Me.txtIpAdd.Visible = False
        'pnlBorder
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
        'lblPostFromDate
        Me.lblPostFromDate.AutoSize = True
        Me.lblPostFromDate.Location = New System.Drawing.Point(0, 15)
        Me.lblPostFromDate.Name = "lblPostFromDate"
        Me.lblPostFromDate.Size = New System.Drawing.Size(84, 13)
        Me.lblPostFromDate.TabIndex = 48
        Me.lblPostFromDate.Text = "lblPostFromDate"
        Me.lblPostFromDate.Visible = False
        'lblBooksFromDate
        Me.lblBooksFromDate.AutoSize = True
        Me.lblBooksFromDate.Location = New System.Drawing.Point(0, 0)
        Me.lblBooksFromDate.Name = "lblBooksFromDate"
        Me.lblBooksFromDate.Size = New System.Drawing.Size(93, 13)
        Me.lblBooksFromDate.TabIndex = 47
        Me.lblBooksFromDate.Text = "lblBooksFromDate"
        Me.lblBooksFromDate.Visible = False
        'Panel2
        Me.Panel2.Controls.Add(Me.TabControl1)
        Me.Panel2.Controls.Add(Me.pnlLoading)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 66)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel2.Size = New System.Drawing.Size(900, 489)
        Me.Panel2.TabIndex = 45
        'TabControl1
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
        Me.TabControl1.Size = New System.Drawing.Size(890, 451)
        Me.TabControl1.TabIndex = 0
        'tbNotification
        Me.tbNotification.Controls.Add(Me.LvNotification)
        Me.tbNotification.Location = New System.Drawing.Point(4, 22)
        Me.tbNotification.Name = "tbNotification"
        Me.tbNotification.Size = New System.Drawing.Size(882, 425)
        Me.tbNotification.TabIndex = 6
        Me.tbNotification.Text = "Notification & Request"
        Me.tbNotification.UseVisualStyleBackColor = True
        'LvNotification
        Me.LvNotification.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LvNotification.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvNotification.FullRowSelect = True
        Me.LvNotification.Location = New System.Drawing.Point(0, 0)
        Me.LvNotification.MultiSelect = False
        Me.LvNotification.Name = "LvNotification"
        Me.LvNotification.Size = New System.Drawing.Size(882, 425)
        Me.LvNotification.TabIndex = 41
        Me.LvNotification.UseCompatibleStateImageBehavior = False
        'tbLedgerDetail
        Me.tbLedgerDetail.Controls.Add(Me.ListView1)
        Me.tbLedgerDetail.Controls.Add(Me.Panel9)
        Me.tbLedgerDetail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbLedgerDetail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tbLedgerDetail.Location = New System.Drawing.Point(4, 22)
        Me.tbLedgerDetail.Margin = New System.Windows.Forms.Padding(0)
        Me.tbLedgerDetail.Name = "tbLedgerDetail"
        Me.tbLedgerDetail.Size = New System.Drawing.Size(882, 425)
        Me.tbLedgerDetail.TabIndex = 0
        Me.tbLedgerDetail.Text = "Ledger Accounts"
        Me.tbLedgerDetail.ToolTipText = "LEDGER ACCOUNTS"
        Me.tbLedgerDetail.UseVisualStyleBackColor = True
        'ListView1
        Me.ListView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListView1.FullRowSelect = True
        Me.ListView1.Location = New System.Drawing.Point(0, 0)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(882, 396)
        Me.ListView1.TabIndex = 37
        Me.ListView1.UseCompatibleStateImageBehavior = False
        'Panel9
        Me.Panel9.Controls.Add(Me.Button7)
        Me.Panel9.Controls.Add(Me.Label21)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel9.Location = New System.Drawing.Point(0, 396)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(882, 29)
        Me.Panel9.TabIndex = 44
        'Button7
        Me.Button7.Location = New System.Drawing.Point(5, 2)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(60, 25)
        Me.Button7.TabIndex = 40
        Me.Button7.Text = "Refresh"
        Me.Button7.UseVisualStyleBackColor = True
        'Label21
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(73, 8)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(273, 13)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Keyboard Shortcuts :  For Export to Excel : Press (Ctrl+E)"
        'tbPending
        Me.tbPending.Controls.Add(Me.ListView2)
        Me.tbPending.Controls.Add(Me.Panel7)
        Me.tbPending.Location = New System.Drawing.Point(4, 22)
        Me.tbPending.Name = "tbPending"
        Me.tbPending.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPending.Size = New System.Drawing.Size(882, 425)
        Me.tbPending.TabIndex = 1
        Me.tbPending.Text = "Payment Voucher Outbox"
        Me.tbPending.UseVisualStyleBackColor = True
        'ListView2
        Me.ListView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListView2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView2.FullRowSelect = True
        Me.ListView2.Location = New System.Drawing.Point(3, 3)
        Me.ListView2.MultiSelect = False
        Me.ListView2.Name = "ListView2"
        Me.ListView2.Size = New System.Drawing.Size(876, 362)
        Me.ListView2.TabIndex = 33
        Me.ListView2.UseCompatibleStateImageBehavior = False
        'Panel7
        Me.Panel7.Controls.Add(Me.Label27)
        Me.Panel7.Controls.Add(Me.txtPaymentVoucherDays)
        Me.Panel7.Controls.Add(Me.Label26)
        Me.Panel7.Controls.Add(Me.BtnReceiptExcel)
        Me.Panel7.Controls.Add(Me.BtnPaymentExcel)
        Me.Panel7.Controls.Add(Me.ChkStopPaymentVoucher)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(3, 365)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(876, 57)
        Me.Panel7.TabIndex = 43
        'Label27
        Me.Label27.AutoSize = True
        Me.Label27.BackColor = System.Drawing.Color.Transparent
        Me.Label27.Location = New System.Drawing.Point(101, 33)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(122, 13)
        Me.Label27.TabIndex = 58
        Me.Label27.Text = "Days Vouchers Only"
        'txtPaymentVoucherDays
        Me.txtPaymentVoucherDays.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPaymentVoucherDays.ForeColor = System.Drawing.Color.Black
        Me.txtPaymentVoucherDays.Location = New System.Drawing.Point(72, 29)
        Me.txtPaymentVoucherDays.Name = "txtPaymentVoucherDays"
        Me.txtPaymentVoucherDays.Size = New System.Drawing.Size(25, 21)
        Me.txtPaymentVoucherDays.TabIndex = 57
        Me.txtPaymentVoucherDays.Text = "7"
        Me.txtPaymentVoucherDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        'Label26
        Me.Label26.AutoSize = True
        Me.Label26.BackColor = System.Drawing.Color.Transparent
        Me.Label26.Location = New System.Drawing.Point(5, 33)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(68, 13)
        Me.Label26.TabIndex = 9
        Me.Label26.Text = "Fetch Last "
        'BtnReceiptExcel
        Me.BtnReceiptExcel.Location = New System.Drawing.Point(481, 3)
        Me.BtnReceiptExcel.Name = "BtnReceiptExcel"
        Me.BtnReceiptExcel.Size = New System.Drawing.Size(234, 23)
        Me.BtnReceiptExcel.TabIndex = 4
        Me.BtnReceiptExcel.Tag = "N"
        Me.BtnReceiptExcel.Text = "Import Receipt Voucher From Excel"
        Me.BtnReceiptExcel.UseVisualStyleBackColor = True
        'BtnPaymentExcel
        Me.BtnPaymentExcel.Location = New System.Drawing.Point(241, 3)
        Me.BtnPaymentExcel.Name = "BtnPaymentExcel"
        Me.BtnPaymentExcel.Size = New System.Drawing.Size(234, 23)
        Me.BtnPaymentExcel.TabIndex = 3
        Me.BtnPaymentExcel.Tag = "N"
        Me.BtnPaymentExcel.Text = "Import Payment Voucher From Excel"
        Me.BtnPaymentExcel.UseVisualStyleBackColor = True
        'ChkStopPaymentVoucher
        Me.ChkStopPaymentVoucher.AutoSize = True
        Me.ChkStopPaymentVoucher.Checked = True
        Me.ChkStopPaymentVoucher.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkStopPaymentVoucher.Location = New System.Drawing.Point(6, 7)
        Me.ChkStopPaymentVoucher.Name = "ChkStopPaymentVoucher"
        Me.ChkStopPaymentVoucher.Size = New System.Drawing.Size(213, 17)
        Me.ChkStopPaymentVoucher.TabIndex = 0
        Me.ChkStopPaymentVoucher.Text = "Stop Fetching Payment Vouchers"
        Me.ChkStopPaymentVoucher.UseVisualStyleBackColor = True
        'tbSalesOutbox
        Me.tbSalesOutbox.Controls.Add(Me.LvSalesOutBox)
        Me.tbSalesOutbox.Controls.Add(Me.Panel8)
        Me.tbSalesOutbox.Location = New System.Drawing.Point(4, 22)
        Me.tbSalesOutbox.Name = "tbSalesOutbox"
        Me.tbSalesOutbox.Size = New System.Drawing.Size(882, 425)
        Me.tbSalesOutbox.TabIndex = 4
        Me.tbSalesOutbox.Text = "Sales Invoice Outbox"
        Me.tbSalesOutbox.UseVisualStyleBackColor = True
        'LvSalesOutBox
        Me.LvSalesOutBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LvSalesOutBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvSalesOutBox.FullRowSelect = True
        Me.LvSalesOutBox.Location = New System.Drawing.Point(0, 0)
        Me.LvSalesOutBox.MultiSelect = False
        Me.LvSalesOutBox.Name = "LvSalesOutBox"
        Me.LvSalesOutBox.Size = New System.Drawing.Size(882, 320)
        Me.LvSalesOutBox.TabIndex = 34
        Me.LvSalesOutBox.UseCompatibleStateImageBehavior = False
        'Panel8
        Me.Panel8.Controls.Add(Me.btSaleReport)
        Me.Panel8.Controls.Add(Me.txtToVoucherDate)
        Me.Panel8.Controls.Add(Me.Label41)
        Me.Panel8.Controls.Add(Me.Label40)
        Me.Panel8.Controls.Add(Me.ChkBatchIMEI)
        Me.Panel8.Controls.Add(Me.btZedViewReport)
        Me.Panel8.Controls.Add(Me.btConfigVouchersZedSales)
        Me.Panel8.Controls.Add(Me.Label31)
        Me.Panel8.Controls.Add(Me.txtVoucherDate)
        Me.Panel8.Controls.Add(Me.btFetchVoucher)
        Me.Panel8.Controls.Add(Me.btAlterInvoice)
        Me.Panel8.Controls.Add(Me.Button23)
        Me.Panel8.Controls.Add(Me.Label28)
        Me.Panel8.Controls.Add(Me.txtSalesVoucherDays)
        Me.Panel8.Controls.Add(Me.Label29)
        Me.Panel8.Controls.Add(Me.BtnPurchaseExcel)
        Me.Panel8.Controls.Add(Me.BtnSalesExcel)
        Me.Panel8.Controls.Add(Me.chkStopSalesVoucher)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel8.Location = New System.Drawing.Point(0, 320)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(882, 105)
        Me.Panel8.TabIndex = 44
        'btSaleReport
        Me.btSaleReport.Location = New System.Drawing.Point(467, 76)
        Me.btSaleReport.Name = "btSaleReport"
        Me.btSaleReport.Size = New System.Drawing.Size(118, 23)
        Me.btSaleReport.TabIndex = 73
        Me.btSaleReport.Tag = "N"
        Me.btSaleReport.Text = "Sale Report"
        Me.btSaleReport.UseVisualStyleBackColor = True
        Me.btSaleReport.Visible = False
        'txtToVoucherDate
        Me.txtToVoucherDate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtToVoucherDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.txtToVoucherDate.Location = New System.Drawing.Point(223, 77)
        Me.txtToVoucherDate.Name = "txtToVoucherDate"
        Me.txtToVoucherDate.Size = New System.Drawing.Size(111, 21)
        Me.txtToVoucherDate.TabIndex = 72
        'Label41
        Me.Label41.AutoSize = True
        Me.Label41.BackColor = System.Drawing.Color.Transparent
        Me.Label41.Location = New System.Drawing.Point(185, 81)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(33, 13)
        Me.Label41.TabIndex = 71
        Me.Label41.Text = "To : "
        'Label40
        Me.Label40.AutoSize = True
        Me.Label40.BackColor = System.Drawing.Color.Transparent
        Me.Label40.Location = New System.Drawing.Point(10, 81)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(49, 13)
        Me.Label40.TabIndex = 70
        Me.Label40.Text = "From : "
        'ChkBatchIMEI
        Me.ChkBatchIMEI.AutoSize = True
        Me.ChkBatchIMEI.Location = New System.Drawing.Point(232, 30)
        Me.ChkBatchIMEI.Name = "ChkBatchIMEI"
        Me.ChkBatchIMEI.Size = New System.Drawing.Size(135, 17)
        Me.ChkBatchIMEI.TabIndex = 69
        Me.ChkBatchIMEI.Text = "Use Batch For IMEI"
        Me.ChkBatchIMEI.UseVisualStyleBackColor = True
        'btZedViewReport
        Me.btZedViewReport.Location = New System.Drawing.Point(584, 52)
        Me.btZedViewReport.Name = "btZedViewReport"
        Me.btZedViewReport.Size = New System.Drawing.Size(113, 23)
        Me.btZedViewReport.TabIndex = 68
        Me.btZedViewReport.Tag = "N"
        Me.btZedViewReport.Text = "View Report"
        Me.btZedViewReport.UseVisualStyleBackColor = True
        Me.btZedViewReport.Visible = False
        'btConfigVouchersZedSales
        Me.btConfigVouchersZedSales.Location = New System.Drawing.Point(347, 52)
        Me.btConfigVouchersZedSales.Name = "btConfigVouchersZedSales"
        Me.btConfigVouchersZedSales.Size = New System.Drawing.Size(236, 23)
        Me.btConfigVouchersZedSales.TabIndex = 67
        Me.btConfigVouchersZedSales.Tag = "N"
        Me.btConfigVouchersZedSales.Text = "Configure Voucher Type For Fetch"
        Me.btConfigVouchersZedSales.UseVisualStyleBackColor = True
        'Label31
        Me.Label31.AutoSize = True
        Me.Label31.BackColor = System.Drawing.Color.Transparent
        Me.Label31.Location = New System.Drawing.Point(4, 56)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(229, 13)
        Me.Label31.TabIndex = 66
        Me.Label31.Text = "Select date range for fetch vouchers : "
        'txtVoucherDate
        Me.txtVoucherDate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVoucherDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.txtVoucherDate.Location = New System.Drawing.Point(60, 77)
        Me.txtVoucherDate.Name = "txtVoucherDate"
        Me.txtVoucherDate.Size = New System.Drawing.Size(111, 21)
        Me.txtVoucherDate.TabIndex = 65
        'btFetchVoucher
        Me.btFetchVoucher.Location = New System.Drawing.Point(347, 76)
        Me.btFetchVoucher.Name = "btFetchVoucher"
        Me.btFetchVoucher.Size = New System.Drawing.Size(118, 23)
        Me.btFetchVoucher.TabIndex = 64
        Me.btFetchVoucher.Tag = "N"
        Me.btFetchVoucher.Text = "Fetch Now"
        Me.btFetchVoucher.UseVisualStyleBackColor = True
        'btAlterInvoice
        Me.btAlterInvoice.Location = New System.Drawing.Point(584, 27)
        Me.btAlterInvoice.Name = "btAlterInvoice"
        Me.btAlterInvoice.Size = New System.Drawing.Size(114, 23)
        Me.btAlterInvoice.TabIndex = 63
        Me.btAlterInvoice.Tag = "N"
        Me.btAlterInvoice.Text = "Alter Invoice"
        Me.btAlterInvoice.UseVisualStyleBackColor = True
        Me.btAlterInvoice.Visible = False
        'Button23
        Me.Button23.Location = New System.Drawing.Point(465, 27)
        Me.Button23.Name = "Button23"
        Me.Button23.Size = New System.Drawing.Size(118, 23)
        Me.Button23.TabIndex = 62
        Me.Button23.Tag = "N"
        Me.Button23.Text = "Create Invoice"
        Me.Button23.UseVisualStyleBackColor = True
        Me.Button23.Visible = False
        'Label28
        Me.Label28.AutoSize = True
        Me.Label28.BackColor = System.Drawing.Color.Transparent
        Me.Label28.Location = New System.Drawing.Point(100, 31)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(122, 13)
        Me.Label28.TabIndex = 61
        Me.Label28.Text = "Days Vouchers Only"
        'txtSalesVoucherDays
        Me.txtSalesVoucherDays.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSalesVoucherDays.ForeColor = System.Drawing.Color.Black
        Me.txtSalesVoucherDays.Location = New System.Drawing.Point(72, 27)
        Me.txtSalesVoucherDays.Name = "txtSalesVoucherDays"
        Me.txtSalesVoucherDays.Size = New System.Drawing.Size(25, 21)
        Me.txtSalesVoucherDays.TabIndex = 60
        Me.txtSalesVoucherDays.Text = "7"
        Me.txtSalesVoucherDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        'Label29
        Me.Label29.AutoSize = True
        Me.Label29.BackColor = System.Drawing.Color.Transparent
        Me.Label29.Location = New System.Drawing.Point(4, 31)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(68, 13)
        Me.Label29.TabIndex = 59
        Me.Label29.Text = "Fetch Last "
        'BtnPurchaseExcel
        Me.BtnPurchaseExcel.Location = New System.Drawing.Point(464, 3)
        Me.BtnPurchaseExcel.Name = "BtnPurchaseExcel"
        Me.BtnPurchaseExcel.Size = New System.Drawing.Size(234, 23)
        Me.BtnPurchaseExcel.TabIndex = 2
        Me.BtnPurchaseExcel.Tag = "N"
        Me.BtnPurchaseExcel.Text = "Import Purchase Voucher From Excel"
        Me.BtnPurchaseExcel.UseVisualStyleBackColor = True
        'BtnSalesExcel
        Me.BtnSalesExcel.Location = New System.Drawing.Point(229, 3)
        Me.BtnSalesExcel.Name = "BtnSalesExcel"
        Me.BtnSalesExcel.Size = New System.Drawing.Size(234, 23)
        Me.BtnSalesExcel.TabIndex = 1
        Me.BtnSalesExcel.Tag = "N"
        Me.BtnSalesExcel.Text = "Import Sales Voucher From Excel"
        Me.BtnSalesExcel.UseVisualStyleBackColor = True
        'chkStopSalesVoucher
        Me.chkStopSalesVoucher.AutoSize = True
        Me.chkStopSalesVoucher.Checked = True
        Me.chkStopSalesVoucher.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStopSalesVoucher.Location = New System.Drawing.Point(6, 7)
        Me.chkStopSalesVoucher.Name = "chkStopSalesVoucher"
        Me.chkStopSalesVoucher.Size = New System.Drawing.Size(194, 17)
        Me.chkStopSalesVoucher.TabIndex = 0
        Me.chkStopSalesVoucher.Text = "Stop Fetching Sales Vouchers"
        Me.chkStopSalesVoucher.UseVisualStyleBackColor = True
        'tbSent
        Me.tbSent.Controls.Add(Me.LvVoucherOutbox)
        Me.tbSent.Location = New System.Drawing.Point(4, 22)
        Me.tbSent.Name = "tbSent"
        Me.tbSent.Size = New System.Drawing.Size(882, 425)
        Me.tbSent.TabIndex = 2
        Me.tbSent.Text = "Sent Items"
        Me.tbSent.UseVisualStyleBackColor = True
        'LvVoucherOutbox
        Me.LvVoucherOutbox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LvVoucherOutbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvVoucherOutbox.FullRowSelect = True
        Me.LvVoucherOutbox.Location = New System.Drawing.Point(0, 0)
        Me.LvVoucherOutbox.MultiSelect = False
        Me.LvVoucherOutbox.Name = "LvVoucherOutbox"
        Me.LvVoucherOutbox.Size = New System.Drawing.Size(882, 425)
        Me.LvVoucherOutbox.TabIndex = 34
        Me.LvVoucherOutbox.UseCompatibleStateImageBehavior = False
        'tbInbox
        Me.tbInbox.Controls.Add(Me.LvVoucherInbox)
        Me.tbInbox.Controls.Add(Me.Panel6)
        Me.tbInbox.Location = New System.Drawing.Point(4, 22)
        Me.tbInbox.Name = "tbInbox"
        Me.tbInbox.Size = New System.Drawing.Size(882, 425)
        Me.tbInbox.TabIndex = 3
        Me.tbInbox.Text = "Voucher Inbox"
        Me.tbInbox.UseVisualStyleBackColor = True
        'LvVoucherInbox
        Me.LvVoucherInbox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LvVoucherInbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LvVoucherInbox.FullRowSelect = True
        Me.LvVoucherInbox.Location = New System.Drawing.Point(0, 0)
        Me.LvVoucherInbox.Name = "LvVoucherInbox"
        Me.LvVoucherInbox.Size = New System.Drawing.Size(882, 396)
        Me.LvVoucherInbox.TabIndex = 40
        Me.LvVoucherInbox.UseCompatibleStateImageBehavior = False
        'Panel6
        Me.Panel6.Controls.Add(Me.Label20)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel6.Location = New System.Drawing.Point(0, 396)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(882, 29)
        Me.Panel6.TabIndex = 42
        'Label20
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(7, 8)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(619, 13)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "Keyboard Shortcuts :  Post Voucher : Press  F2;  Skip Voucher : Press  Del;  Expo" & _
            "rt to Excel : Press Ctrl+E"
        'tbMessage
        Me.tbMessage.Controls.Add(Me.pnlInboxMessage)
        Me.tbMessage.Controls.Add(Me.pnlSendMessage)
        Me.tbMessage.Controls.Add(Me.pnlFriendList)
        Me.tbMessage.Location = New System.Drawing.Point(4, 22)
        Me.tbMessage.Name = "tbMessage"
        Me.tbMessage.Size = New System.Drawing.Size(882, 425)
        Me.tbMessage.TabIndex = 5
        Me.tbMessage.Text = "Messenger"
        Me.tbMessage.UseVisualStyleBackColor = True
        'pnlInboxMessage
        Me.pnlInboxMessage.BackColor = System.Drawing.Color.White
        Me.pnlInboxMessage.Controls.Add(Me.txtInboxMessage)
        Me.pnlInboxMessage.Controls.Add(Me.Panel5)
        Me.pnlInboxMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlInboxMessage.Location = New System.Drawing.Point(281, 0)
        Me.pnlInboxMessage.Margin = New System.Windows.Forms.Padding(10)
        Me.pnlInboxMessage.Name = "pnlInboxMessage"
        Me.pnlInboxMessage.Padding = New System.Windows.Forms.Padding(15)
        Me.pnlInboxMessage.Size = New System.Drawing.Size(601, 355)
        Me.pnlInboxMessage.TabIndex = 4
        'txtInboxMessage
        Me.txtInboxMessage.BackColor = System.Drawing.Color.White
        Me.txtInboxMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtInboxMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtInboxMessage.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInboxMessage.Location = New System.Drawing.Point(15, 43)
        Me.txtInboxMessage.Margin = New System.Windows.Forms.Padding(15)
        Me.txtInboxMessage.Name = "txtInboxMessage"
        Me.txtInboxMessage.ReadOnly = True
        Me.txtInboxMessage.Size = New System.Drawing.Size(571, 297)
        Me.txtInboxMessage.TabIndex = 5
        Me.txtInboxMessage.Text = ""
        'Panel5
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
        'LinkLabel2
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Location = New System.Drawing.Point(473, 8)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(38, 13)
        Me.LinkLabel2.TabIndex = 2
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "Clear"
        'LinkLabel1
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(336, 7)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(112, 13)
        Me.LinkLabel1.TabIndex = 1
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Back to Friend List"
        'lblSendToParty
        Me.lblSendToParty.AutoSize = True
        Me.lblSendToParty.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSendToParty.Location = New System.Drawing.Point(22, 10)
        Me.lblSendToParty.Name = "lblSendToParty"
        Me.lblSendToParty.Size = New System.Drawing.Size(0, 13)
        Me.lblSendToParty.TabIndex = 0
        'pnlSendMessage
        Me.pnlSendMessage.Controls.Add(Me.Panel4)
        Me.pnlSendMessage.Controls.Add(Me.Panel3)
        Me.pnlSendMessage.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlSendMessage.Location = New System.Drawing.Point(281, 355)
        Me.pnlSendMessage.Name = "pnlSendMessage"
        Me.pnlSendMessage.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlSendMessage.Size = New System.Drawing.Size(601, 70)
        Me.pnlSendMessage.TabIndex = 3
        'Panel4
        Me.Panel4.Controls.Add(Me.txtOutboxMessage)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(5, 5)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel4.Size = New System.Drawing.Size(474, 60)
        Me.Panel4.TabIndex = 1
        'txtOutboxMessage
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
        'Panel3
        Me.Panel3.Controls.Add(Me.Button8)
        Me.Panel3.Controls.Add(Me.btSendMessage)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel3.Location = New System.Drawing.Point(479, 5)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Padding = New System.Windows.Forms.Padding(2)
        Me.Panel3.Size = New System.Drawing.Size(117, 60)
        Me.Panel3.TabIndex = 0
        'Button8
        Me.Button8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Button8.Location = New System.Drawing.Point(2, 28)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(113, 30)
        Me.Button8.TabIndex = 4
        Me.Button8.Text = "Cancel"
        Me.Button8.UseVisualStyleBackColor = True
        'btSendMessage
        Me.btSendMessage.Dock = System.Windows.Forms.DockStyle.Top
        Me.btSendMessage.Location = New System.Drawing.Point(2, 2)
        Me.btSendMessage.Name = "btSendMessage"
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()

    End Sub
End Class
