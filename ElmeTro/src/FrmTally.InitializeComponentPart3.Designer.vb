Partial Class FrmTally
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTally))
        '
        'LvVoucherDetailSalesInbox
        '
        Me.LvVoucherDetailSalesInbox.GridLiness = True
        Me.LvVoucherDetailSalesInbox.Location = New System.Drawing.Point(5, 5)
        Me.LvVoucherDetailSalesInbox.MultiSelect = False
        Me.LvVoucherDetailSalesInbox.Name = "LvVoucherDetailSalesInbox"
        Me.LvVoucherDetailSalesInbox.Size = New System.Drawing.Size(655, 241)
        Me.LvVoucherDetailSalesInbox.TabIndex = 33
        Me.LvVoucherDetailSalesInbox.UncheckedImage = CType(resources.GetObject("LvVoucherDetailSalesInbox.UncheckedImage"), System.Drawing.Bitmap)
        '
        'Panel24
        '
        Me.Panel24.Controls.Add(Me.ChkBatchToItemDesc)
        Me.Panel24.Controls.Add(Me.ChkItemDescConvertBatch)
        Me.Panel24.Controls.Add(Me.lblNetAmountInbox)
        Me.Panel24.Controls.Add(Me.txtVDeleteSalesInbox)
        Me.Panel24.Controls.Add(Me.chkAskSalesInbox)
        Me.Panel24.Controls.Add(Me.txtPostLaterSalesInbox)
        Me.Panel24.Controls.Add(Me.BtPostVoucherSalesInbox)
        Me.Panel24.Controls.Add(Me.Label6)
        Me.Panel24.Controls.Add(Me.txtNarrationSalesInbox)
        Me.Panel24.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel24.Location = New System.Drawing.Point(0, 324)
        Me.Panel24.Name = "Panel24"
        Me.Panel24.Size = New System.Drawing.Size(665, 115)
        Me.Panel24.TabIndex = 48
        '
        'ChkBatchToItemDesc
        '
        Me.ChkBatchToItemDesc.AutoSize = True
        Me.ChkBatchToItemDesc.BackColor = System.Drawing.Color.Transparent
        Me.ChkBatchToItemDesc.Location = New System.Drawing.Point(418, 42)
        Me.ChkBatchToItemDesc.Name = "ChkBatchToItemDesc"
        Me.ChkBatchToItemDesc.Size = New System.Drawing.Size(234, 17)
        Me.ChkBatchToItemDesc.TabIndex = 55
        Me.ChkBatchToItemDesc.Text = "Convert Batch Into Item Description"
        Me.ChkBatchToItemDesc.UseVisualStyleBackColor = False
        Me.ChkBatchToItemDesc.Visible = False
        '
        'ChkItemDescConvertBatch
        '
        Me.ChkItemDescConvertBatch.AutoSize = True
        Me.ChkItemDescConvertBatch.BackColor = System.Drawing.Color.Transparent
        Me.ChkItemDescConvertBatch.Location = New System.Drawing.Point(418, 21)
        Me.ChkItemDescConvertBatch.Name = "ChkItemDescConvertBatch"
        Me.ChkItemDescConvertBatch.Size = New System.Drawing.Size(234, 17)
        Me.ChkItemDescConvertBatch.TabIndex = 54
        Me.ChkItemDescConvertBatch.Text = "Convert Item Description Into Batch"
        Me.ChkItemDescConvertBatch.UseVisualStyleBackColor = False
        Me.ChkItemDescConvertBatch.Visible = False
        '
        'lblNetAmountInbox
        '
        Me.lblNetAmountInbox.AutoSize = True
        Me.lblNetAmountInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblNetAmountInbox.Location = New System.Drawing.Point(10, 20)
        Me.lblNetAmountInbox.Name = "lblNetAmountInbox"
        Me.lblNetAmountInbox.Size = New System.Drawing.Size(78, 13)
        Me.lblNetAmountInbox.TabIndex = 53
        Me.lblNetAmountInbox.Text = "TotalAmount"
        Me.lblNetAmountInbox.Visible = False
        '
        'txtVDeleteSalesInbox
        '
        Me.txtVDeleteSalesInbox.Location = New System.Drawing.Point(386, 69)
        Me.txtVDeleteSalesInbox.Name = "txtVDeleteSalesInbox"
        Me.txtVDeleteSalesInbox.Size = New System.Drawing.Size(75, 38)
        Me.txtVDeleteSalesInbox.TabIndex = 52
        Me.txtVDeleteSalesInbox.Text = "S&kip"
        Me.txtVDeleteSalesInbox.UseVisualStyleBackColor = True
        '
        'chkAskSalesInbox
        '
        Me.chkAskSalesInbox.AutoSize = True
        Me.chkAskSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.chkAskSalesInbox.Location = New System.Drawing.Point(8, 2)
        Me.chkAskSalesInbox.Name = "chkAskSalesInbox"
        Me.chkAskSalesInbox.Size = New System.Drawing.Size(378, 17)
        Me.chkAskSalesInbox.TabIndex = 51
        Me.chkAskSalesInbox.Text = "&Don’t ask again for this party from next transaction onwards?"
        Me.chkAskSalesInbox.UseVisualStyleBackColor = False
        Me.chkAskSalesInbox.Visible = False
        '
        'txtPostLaterSalesInbox
        '
        Me.txtPostLaterSalesInbox.Location = New System.Drawing.Point(574, 69)
        Me.txtPostLaterSalesInbox.Name = "txtPostLaterSalesInbox"
        Me.txtPostLaterSalesInbox.Size = New System.Drawing.Size(76, 38)
        Me.txtPostLaterSalesInbox.TabIndex = 50
        Me.txtPostLaterSalesInbox.Text = "Post &Later"
        Me.txtPostLaterSalesInbox.UseVisualStyleBackColor = True
        '
        'BtPostVoucherSalesInbox
        '
        Me.BtPostVoucherSalesInbox.Location = New System.Drawing.Point(472, 69)
        Me.BtPostVoucherSalesInbox.Name = "BtPostVoucherSalesInbox"
        Me.BtPostVoucherSalesInbox.Size = New System.Drawing.Size(91, 38)
        Me.BtPostVoucherSalesInbox.TabIndex = 49
        Me.BtPostVoucherSalesInbox.Text = "&Post Now"
        Me.BtPostVoucherSalesInbox.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(10, 33)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 13)
        Me.Label6.TabIndex = 48
        Me.Label6.Text = "Narration"
        '
        'txtNarrationSalesInbox
        '
        Me.txtNarrationSalesInbox.Location = New System.Drawing.Point(7, 51)
        Me.txtNarrationSalesInbox.Multiline = True
        Me.txtNarrationSalesInbox.Name = "txtNarrationSalesInbox"
        Me.txtNarrationSalesInbox.Size = New System.Drawing.Size(353, 56)
        Me.txtNarrationSalesInbox.TabIndex = 47
        '
        'Panel23
        '
        Me.Panel23.Controls.Add(Me.Button36)
        Me.Panel23.Controls.Add(Me.ChkMultiplePurchaseLedger)
        Me.Panel23.Controls.Add(Me.Label35)
        Me.Panel23.Controls.Add(Me.cmbGodownNameInbox)
        Me.Panel23.Controls.Add(Me.Label34)
        Me.Panel23.Controls.Add(Me.CmbPurchaseLedger)
        Me.Panel23.Controls.Add(Me.cmbVoucherTypePurchase)
        Me.Panel23.Controls.Add(Me.lblItemDescSalesInbox)
        Me.Panel23.Controls.Add(Me.lblGodownNameSalesInbox)
        Me.Panel23.Controls.Add(Me.lblBatchNameSalesInbox)
        Me.Panel23.Controls.Add(Me.lblItemAmountSalesInbox)
        Me.Panel23.Controls.Add(Me.lblTaxParentInbox)
        Me.Panel23.Controls.Add(Me.lblTaxAmountInbox)
        Me.Panel23.Controls.Add(Me.lblTaxRateInbox)
        Me.Panel23.Controls.Add(Me.lblTaxNameInbox)
        Me.Panel23.Controls.Add(Me.lblUnitInbox)
        Me.Panel23.Controls.Add(Me.lblRateInbox)
        Me.Panel23.Controls.Add(Me.lblQtyInbox)
        Me.Panel23.Controls.Add(Me.lblItemInbox)
        Me.Panel23.Controls.Add(Me.txtVDateSalesInbox)
        Me.Panel23.Controls.Add(Me.GUIDSalesInbox)
        Me.Panel23.Controls.Add(Me.lblPostTypeSalesInbox)
        Me.Panel23.Controls.Add(Me.Button4)
        Me.Panel23.Controls.Add(Me.lblVoucherTypeSalesInbox)
        Me.Panel23.Controls.Add(Me.lblPartyNameSalesInbox)
        Me.Panel23.Controls.Add(Me.lblVDateSalesInbox)
        Me.Panel23.Controls.Add(Me.lblmasteridsalesInbox)
        Me.Panel23.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel23.Location = New System.Drawing.Point(0, 0)
        Me.Panel23.Name = "Panel23"
        Me.Panel23.Size = New System.Drawing.Size(665, 73)
        Me.Panel23.TabIndex = 47
        '
        'Button36
        '
        Me.Button36.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button36.Location = New System.Drawing.Point(618, 0)
        Me.Button36.Name = "Button36"
        Me.Button36.Size = New System.Drawing.Size(27, 73)
        Me.Button36.TabIndex = 71
        Me.Button36.Text = "■"
        Me.Button36.UseVisualStyleBackColor = True
        '
        'ChkMultiplePurchaseLedger
        '
        Me.ChkMultiplePurchaseLedger.AutoSize = True
        Me.ChkMultiplePurchaseLedger.BackColor = System.Drawing.Color.Transparent
        Me.ChkMultiplePurchaseLedger.Location = New System.Drawing.Point(447, 49)
        Me.ChkMultiplePurchaseLedger.Name = "ChkMultiplePurchaseLedger"
        Me.ChkMultiplePurchaseLedger.Size = New System.Drawing.Size(168, 17)
        Me.ChkMultiplePurchaseLedger.TabIndex = 70
        Me.ChkMultiplePurchaseLedger.Text = "Multiple Purchase Ledger"
        Me.ChkMultiplePurchaseLedger.UseVisualStyleBackColor = False
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.BackColor = System.Drawing.Color.Transparent
        Me.Label35.Location = New System.Drawing.Point(205, 25)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(101, 13)
        Me.Label35.TabIndex = 69
        Me.Label35.Text = "Select Godown :"
        '
        'cmbGodownNameInbox
        '
        Me.cmbGodownNameInbox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGodownNameInbox.FormattingEnabled = True
        Me.cmbGodownNameInbox.Location = New System.Drawing.Point(308, 21)
        Me.cmbGodownNameInbox.Name = "cmbGodownNameInbox"
        Me.cmbGodownNameInbox.Size = New System.Drawing.Size(131, 21)
        Me.cmbGodownNameInbox.TabIndex = 68
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.BackColor = System.Drawing.Color.Transparent
        Me.Label34.Location = New System.Drawing.Point(162, 49)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(145, 13)
        Me.Label34.TabIndex = 67
        Me.Label34.Text = "Select Puchase Ledger :"
        '
        'CmbPurchaseLedger
        '
        Me.CmbPurchaseLedger.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPurchaseLedger.FormattingEnabled = True
        Me.CmbPurchaseLedger.Location = New System.Drawing.Point(308, 46)
        Me.CmbPurchaseLedger.Name = "CmbPurchaseLedger"
        Me.CmbPurchaseLedger.Size = New System.Drawing.Size(131, 21)
        Me.CmbPurchaseLedger.TabIndex = 66
        '
        'cmbVoucherTypePurchase
        '
        Me.cmbVoucherTypePurchase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVoucherTypePurchase.FormattingEnabled = True
        Me.cmbVoucherTypePurchase.Location = New System.Drawing.Point(13, 45)
        Me.cmbVoucherTypePurchase.Name = "cmbVoucherTypePurchase"
        Me.cmbVoucherTypePurchase.Size = New System.Drawing.Size(131, 21)
        Me.cmbVoucherTypePurchase.TabIndex = 65
        '
        'lblItemDescSalesInbox
        '
        Me.lblItemDescSalesInbox.AutoSize = True
        Me.lblItemDescSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblItemDescSalesInbox.Location = New System.Drawing.Point(210, 42)
        Me.lblItemDescSalesInbox.Name = "lblItemDescSalesInbox"
        Me.lblItemDescSalesInbox.Size = New System.Drawing.Size(62, 13)
        Me.lblItemDescSalesInbox.TabIndex = 64
        Me.lblItemDescSalesInbox.Text = "ItemDesc"
        Me.lblItemDescSalesInbox.Visible = False
        '
        'lblGodownNameSalesInbox
        '
        Me.lblGodownNameSalesInbox.AutoSize = True
        Me.lblGodownNameSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblGodownNameSalesInbox.Location = New System.Drawing.Point(312, 23)
        Me.lblGodownNameSalesInbox.Name = "lblGodownNameSalesInbox"
        Me.lblGodownNameSalesInbox.Size = New System.Drawing.Size(86, 13)
        Me.lblGodownNameSalesInbox.TabIndex = 63
        Me.lblGodownNameSalesInbox.Text = "GodownName"
        Me.lblGodownNameSalesInbox.Visible = False
        '
        'lblBatchNameSalesInbox
        '
        Me.lblBatchNameSalesInbox.AutoSize = True
        Me.lblBatchNameSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblBatchNameSalesInbox.Location = New System.Drawing.Point(240, 21)
        Me.lblBatchNameSalesInbox.Name = "lblBatchNameSalesInbox"
        Me.lblBatchNameSalesInbox.Size = New System.Drawing.Size(72, 13)
        Me.lblBatchNameSalesInbox.TabIndex = 62
        Me.lblBatchNameSalesInbox.Text = "BatchName"
        Me.lblBatchNameSalesInbox.Visible = False
        '
        'lblItemAmountSalesInbox
        '
        Me.lblItemAmountSalesInbox.AutoSize = True
        Me.lblItemAmountSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblItemAmountSalesInbox.Location = New System.Drawing.Point(141, 23)
        Me.lblItemAmountSalesInbox.Name = "lblItemAmountSalesInbox"
        Me.lblItemAmountSalesInbox.Size = New System.Drawing.Size(78, 13)
        Me.lblItemAmountSalesInbox.TabIndex = 61
        Me.lblItemAmountSalesInbox.Text = "ItemAmount"
        Me.lblItemAmountSalesInbox.Visible = False
        '
        'lblTaxParentInbox
        '
        Me.lblTaxParentInbox.AutoSize = True
        Me.lblTaxParentInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxParentInbox.Location = New System.Drawing.Point(378, 42)
        Me.lblTaxParentInbox.Name = "lblTaxParentInbox"
        Me.lblTaxParentInbox.Size = New System.Drawing.Size(64, 13)
        Me.lblTaxParentInbox.TabIndex = 60
        Me.lblTaxParentInbox.Text = "TaxParent"
        Me.lblTaxParentInbox.Visible = False
        '
        'lblTaxAmountInbox
        '
        Me.lblTaxAmountInbox.AutoSize = True
        Me.lblTaxAmountInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxAmountInbox.Location = New System.Drawing.Point(295, 40)
        Me.lblTaxAmountInbox.Name = "lblTaxAmountInbox"
        Me.lblTaxAmountInbox.Size = New System.Drawing.Size(71, 13)
        Me.lblTaxAmountInbox.TabIndex = 59
        Me.lblTaxAmountInbox.Text = "TaxAmount"
        Me.lblTaxAmountInbox.Visible = False
        '
        'lblTaxRateInbox
        '
        Me.lblTaxRateInbox.AutoSize = True
        Me.lblTaxRateInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxRateInbox.Location = New System.Drawing.Point(491, 11)
        Me.lblTaxRateInbox.Name = "lblTaxRateInbox"
        Me.lblTaxRateInbox.Size = New System.Drawing.Size(53, 13)
        Me.lblTaxRateInbox.TabIndex = 58
        Me.lblTaxRateInbox.Text = "TaxRate"
        Me.lblTaxRateInbox.Visible = False
        '
        'lblTaxNameInbox
        '
        Me.lblTaxNameInbox.AutoSize = True
        Me.lblTaxNameInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblTaxNameInbox.Location = New System.Drawing.Point(419, 11)
        Me.lblTaxNameInbox.Name = "lblTaxNameInbox"
        Me.lblTaxNameInbox.Size = New System.Drawing.Size(60, 13)
        Me.lblTaxNameInbox.TabIndex = 57
        Me.lblTaxNameInbox.Text = "TaxName"
        Me.lblTaxNameInbox.Visible = False
        '
        'lblUnitInbox
        '
        Me.lblUnitInbox.AutoSize = True
        Me.lblUnitInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblUnitInbox.Location = New System.Drawing.Point(357, 9)
        Me.lblUnitInbox.Name = "lblUnitInbox"
        Me.lblUnitInbox.Size = New System.Drawing.Size(29, 13)
        Me.lblUnitInbox.TabIndex = 56
        Me.lblUnitInbox.Text = "Unit"
        Me.lblUnitInbox.Visible = False
        '
        'lblRateInbox
        '
        Me.lblRateInbox.AutoSize = True
        Me.lblRateInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblRateInbox.Location = New System.Drawing.Point(292, 9)
        Me.lblRateInbox.Name = "lblRateInbox"
        Me.lblRateInbox.Size = New System.Drawing.Size(33, 13)
        Me.lblRateInbox.TabIndex = 55
        Me.lblRateInbox.Text = "Rate"
        Me.lblRateInbox.Visible = False
        '
        'lblQtyInbox
        '
        Me.lblQtyInbox.AutoSize = True
        Me.lblQtyInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblQtyInbox.Location = New System.Drawing.Point(206, 8)
        Me.lblQtyInbox.Name = "lblQtyInbox"
        Me.lblQtyInbox.Size = New System.Drawing.Size(27, 13)
        Me.lblQtyInbox.TabIndex = 54
        Me.lblQtyInbox.Text = "Qty"
        Me.lblQtyInbox.Visible = False
        '
        'lblItemInbox
        '
        Me.lblItemInbox.AutoSize = True
        Me.lblItemInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblItemInbox.Location = New System.Drawing.Point(117, 8)
        Me.lblItemInbox.Name = "lblItemInbox"
        Me.lblItemInbox.Size = New System.Drawing.Size(34, 13)
        Me.lblItemInbox.TabIndex = 53
        Me.lblItemInbox.Text = "Item"
        Me.lblItemInbox.Visible = False
        '
        'txtVDateSalesInbox
        '
        Me.txtVDateSalesInbox.Location = New System.Drawing.Point(539, 20)
        Me.txtVDateSalesInbox.Mask = "00-00-0000"
        Me.txtVDateSalesInbox.Name = "txtVDateSalesInbox"
        Me.txtVDateSalesInbox.Size = New System.Drawing.Size(73, 21)
        Me.txtVDateSalesInbox.TabIndex = 52
        '
        'GUIDSalesInbox
        '
        Me.GUIDSalesInbox.AutoSize = True
        Me.GUIDSalesInbox.Location = New System.Drawing.Point(204, 49)
        Me.GUIDSalesInbox.Name = "GUIDSalesInbox"
        Me.GUIDSalesInbox.Size = New System.Drawing.Size(0, 13)
        Me.GUIDSalesInbox.TabIndex = 51
        Me.GUIDSalesInbox.Visible = False
        '
        'lblPostTypeSalesInbox
        '
        Me.lblPostTypeSalesInbox.AutoSize = True
        Me.lblPostTypeSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblPostTypeSalesInbox.Location = New System.Drawing.Point(3, 4)
        Me.lblPostTypeSalesInbox.Name = "lblPostTypeSalesInbox"
        Me.lblPostTypeSalesInbox.Size = New System.Drawing.Size(44, 13)
        Me.lblPostTypeSalesInbox.TabIndex = 50
        Me.lblPostTypeSalesInbox.Text = "Label9"
        Me.lblPostTypeSalesInbox.Visible = False
        '
        'Button4
        '
        Me.Button4.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button4.Location = New System.Drawing.Point(645, 0)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(20, 73)
        Me.Button4.TabIndex = 49
        Me.Button4.Text = "X"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'lblVoucherTypeSalesInbox
        '
        Me.lblVoucherTypeSalesInbox.AutoSize = True
        Me.lblVoucherTypeSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblVoucherTypeSalesInbox.Location = New System.Drawing.Point(22, 49)
        Me.lblVoucherTypeSalesInbox.Name = "lblVoucherTypeSalesInbox"
        Me.lblVoucherTypeSalesInbox.Size = New System.Drawing.Size(84, 13)
        Me.lblVoucherTypeSalesInbox.TabIndex = 48
        Me.lblVoucherTypeSalesInbox.Text = "Voucher Type"
        '
        'lblPartyNameSalesInbox
        '
        Me.lblPartyNameSalesInbox.AutoSize = True
        Me.lblPartyNameSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblPartyNameSalesInbox.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPartyNameSalesInbox.Location = New System.Drawing.Point(20, 23)
        Me.lblPartyNameSalesInbox.Name = "lblPartyNameSalesInbox"
        Me.lblPartyNameSalesInbox.Size = New System.Drawing.Size(85, 14)
        Me.lblPartyNameSalesInbox.TabIndex = 47
        Me.lblPartyNameSalesInbox.Text = "Party Name"
        '
        'lblVDateSalesInbox
        '
        Me.lblVDateSalesInbox.AutoSize = True
        Me.lblVDateSalesInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblVDateSalesInbox.Location = New System.Drawing.Point(499, 23)
        Me.lblVDateSalesInbox.Name = "lblVDateSalesInbox"
        Me.lblVDateSalesInbox.Size = New System.Drawing.Size(34, 13)
        Me.lblVDateSalesInbox.TabIndex = 46
        Me.lblVDateSalesInbox.Text = "Date"
        Me.lblVDateSalesInbox.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblmasteridsalesInbox
        '
        Me.lblmasteridsalesInbox.AutoSize = True
        Me.lblmasteridsalesInbox.Location = New System.Drawing.Point(221, -14)
        Me.lblmasteridsalesInbox.Name = "lblmasteridsalesInbox"
        Me.lblmasteridsalesInbox.Size = New System.Drawing.Size(57, 13)
        Me.lblmasteridsalesInbox.TabIndex = 23
        Me.lblmasteridsalesInbox.Text = "masterid"
        Me.lblmasteridsalesInbox.Visible = False
        '
        'lblAlertMessage
        '
        Me.lblAlertMessage.AutoSize = True
        Me.lblAlertMessage.BackColor = System.Drawing.Color.Transparent
        Me.lblAlertMessage.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAlertMessage.Location = New System.Drawing.Point(16, 58)
        Me.lblAlertMessage.MaximumSize = New System.Drawing.Size(258, 40)
        Me.lblAlertMessage.Name = "lblAlertMessage"
        Me.lblAlertMessage.Size = New System.Drawing.Size(135, 13)
        Me.lblAlertMessage.TabIndex = 0
        Me.lblAlertMessage.Text = "Connection Request"
        '
        'Button9
        '
        Me.Button9.BackgroundImage = CType(resources.GetObject("Button9.BackgroundImage"), System.Drawing.Image)
        Me.Button9.Location = New System.Drawing.Point(16, 254)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(75, 23)
        Me.Button9.TabIndex = 1
        Me.Button9.Text = "Yes"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.BackgroundImage = CType(resources.GetObject("Button10.BackgroundImage"), System.Drawing.Image)
        Me.Button10.Location = New System.Drawing.Point(110, 254)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(75, 23)
        Me.Button10.TabIndex = 2
        Me.Button10.Text = "No"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.BackgroundImage = CType(resources.GetObject("Button11.BackgroundImage"), System.Drawing.Image)
        Me.Button11.Location = New System.Drawing.Point(199, 254)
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
        Me.pnlAlert.Location = New System.Drawing.Point(205, 133)
        Me.pnlAlert.Name = "pnlAlert"
        Me.pnlAlert.Size = New System.Drawing.Size(457, 287)
        Me.pnlAlert.TabIndex = 48
        Me.pnlAlert.Visible = False
        '
        'lblCompanyName
        '
        Me.lblCompanyName.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompanyName.Location = New System.Drawing.Point(16, 97)
        Me.lblCompanyName.Name = "lblCompanyName"
        Me.lblCompanyName.Size = New System.Drawing.Size(256, 21)
        Me.lblCompanyName.TabIndex = 6
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Location = New System.Drawing.Point(16, 128)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(388, 117)
        Me.Label14.TabIndex = 5
        Me.Label14.Text = resources.GetString("Label14.Text")
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(16, 77)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(49, 13)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "From : "
        '
        'pnlVoucherInbox
        '
        Me.pnlVoucherInbox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlVoucherInbox.Controls.Add(Me.Button32)
        Me.pnlVoucherInbox.Controls.Add(Me.PnlRejectStatus)
        Me.pnlVoucherInbox.Controls.Add(Me.lblmasteridInbox)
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
        Me.pnlVoucherInbox.Location = New System.Drawing.Point(67, 121)
        Me.pnlVoucherInbox.Name = "pnlVoucherInbox"
        Me.pnlVoucherInbox.Size = New System.Drawing.Size(640, 326)
        Me.pnlVoucherInbox.TabIndex = 49
        Me.pnlVoucherInbox.Visible = False
        '
        'Button32
        '
        Me.Button32.Location = New System.Drawing.Point(247, 278)
        Me.Button32.Name = "Button32"
        Me.Button32.Size = New System.Drawing.Size(92, 38)
        Me.Button32.TabIndex = 25
        Me.Button32.Text = "&Skip/Reject"
        Me.Button32.UseVisualStyleBackColor = True
        '
        'PnlRejectStatus
        '
        Me.PnlRejectStatus.Controls.Add(Me.txtRejectReason)
        Me.PnlRejectStatus.Controls.Add(Me.Panel19)
        Me.PnlRejectStatus.Location = New System.Drawing.Point(148, 78)
        Me.PnlRejectStatus.Margin = New System.Windows.Forms.Padding(10)
        Me.PnlRejectStatus.Name = "PnlRejectStatus"
        Me.PnlRejectStatus.Padding = New System.Windows.Forms.Padding(5)
        Me.PnlRejectStatus.Size = New System.Drawing.Size(357, 126)
        Me.PnlRejectStatus.TabIndex = 24
        Me.PnlRejectStatus.Visible = False
        '
        'txtRejectReason
        '
        Me.txtRejectReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRejectReason.Location = New System.Drawing.Point(5, 5)
        Me.txtRejectReason.MaxLength = 250
        Me.txtRejectReason.Multiline = True
        Me.txtRejectReason.Name = "txtRejectReason"
        Me.txtRejectReason.Size = New System.Drawing.Size(347, 79)
        Me.txtRejectReason.TabIndex = 23
        '
        'Panel19
        '
        Me.Panel19.Controls.Add(Me.txtVDeleteInbox)
        Me.Panel19.Controls.Add(Me.Button33)
        Me.Panel19.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel19.Location = New System.Drawing.Point(5, 84)
        Me.Panel19.Name = "Panel19"
        Me.Panel19.Size = New System.Drawing.Size(347, 37)
        Me.Panel19.TabIndex = 24
        '
        'txtVDeleteInbox
        '
        Me.txtVDeleteInbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtVDeleteInbox.Location = New System.Drawing.Point(175, 0)
        Me.txtVDeleteInbox.Name = "txtVDeleteInbox"
        Me.txtVDeleteInbox.Size = New System.Drawing.Size(172, 37)
        Me.txtVDeleteInbox.TabIndex = 22
        Me.txtVDeleteInbox.Text = "&Ok"
        Me.txtVDeleteInbox.UseVisualStyleBackColor = True
        '
        'Button33
        '
        Me.Button33.Dock = System.Windows.Forms.DockStyle.Left
        Me.Button33.Location = New System.Drawing.Point(0, 0)
        Me.Button33.Name = "Button33"
        Me.Button33.Size = New System.Drawing.Size(175, 37)
        Me.Button33.TabIndex = 23
        Me.Button33.Text = "&Cancel"
        Me.Button33.UseVisualStyleBackColor = True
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
        'txtVdateInbox
        '
        Me.txtVdateInbox.Location = New System.Drawing.Point(553, 42)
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
        Me.chkAskInbox.Text = "&Don’t ask again for this party from next transaction onwards?"
        Me.chkAskInbox.UseVisualStyleBackColor = False
        Me.chkAskInbox.Visible = False
        '
        'cmbBankInbox
        '
        Me.cmbBankInbox.FormattingEnabled = True
        Me.cmbBankInbox.Location = New System.Drawing.Point(149, 234)
        Me.cmbBankInbox.Name = "cmbBankInbox"
        Me.cmbBankInbox.Size = New System.Drawing.Size(341, 21)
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
        Me.Button2.Location = New System.Drawing.Point(613, 3)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(20, 23)
        Me.Button2.TabIndex = 14
        Me.Button2.Text = "X"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'txtPostLaterInbox
        '
        Me.txtPostLaterInbox.Location = New System.Drawing.Point(415, 278)
        Me.txtPostLaterInbox.Name = "txtPostLaterInbox"
        Me.txtPostLaterInbox.Size = New System.Drawing.Size(76, 38)
        Me.txtPostLaterInbox.TabIndex = 13
        Me.txtPostLaterInbox.Text = "Post &Later"
        Me.txtPostLaterInbox.UseVisualStyleBackColor = True
        '
        'BtPostVoucherInbox
        '
        Me.BtPostVoucherInbox.Location = New System.Drawing.Point(343, 278)
        Me.BtPostVoucherInbox.Name = "BtPostVoucherInbox"
        Me.BtPostVoucherInbox.Size = New System.Drawing.Size(67, 38)
        Me.BtPostVoucherInbox.TabIndex = 11
        Me.BtPostVoucherInbox.Text = "&Post Now"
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
        Me.LvVoucherDetailInbox.Size = New System.Drawing.Size(611, 156)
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
        Me.lblVDateInbox.Location = New System.Drawing.Point(509, 45)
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
        Me.PnlUpdateServer.Controls.Add(Me.btUpdateCompName)
        Me.PnlUpdateServer.Controls.Add(Me.txtCompName)
        Me.PnlUpdateServer.Controls.Add(Me.Label49)
        Me.PnlUpdateServer.Controls.Add(Me.lblCurrentMobileNo)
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
        Me.PnlUpdateServer.Size = New System.Drawing.Size(533, 242)
        Me.PnlUpdateServer.TabIndex = 50
        Me.PnlUpdateServer.Visible = False
        '
        'btUpdateCompName
        '
        Me.btUpdateCompName.BackgroundImage = CType(resources.GetObject("btUpdateCompName.BackgroundImage"), System.Drawing.Image)
        Me.btUpdateCompName.Location = New System.Drawing.Point(288, 28)
        Me.btUpdateCompName.Name = "btUpdateCompName"
        Me.btUpdateCompName.Size = New System.Drawing.Size(81, 23)
        Me.btUpdateCompName.TabIndex = 79
        Me.btUpdateCompName.Text = "Update"
        Me.btUpdateCompName.UseVisualStyleBackColor = True
        '
        'txtCompName
        '
        Me.txtCompName.Location = New System.Drawing.Point(17, 29)
        Me.txtCompName.MaxLength = 150
        Me.txtCompName.Name = "txtCompName"
        Me.txtCompName.Size = New System.Drawing.Size(266, 21)
        Me.txtCompName.TabIndex = 78
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.BackColor = System.Drawing.Color.Transparent
        Me.Label49.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.Location = New System.Drawing.Point(15, 9)
        Me.Label49.MaximumSize = New System.Drawing.Size(500, 40)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(204, 13)
        Me.Label49.TabIndex = 77
        Me.Label49.Text = "Update Your Company Name : "
        '
        'lblCurrentMobileNo
        '
        Me.lblCurrentMobileNo.AutoSize = True
        Me.lblCurrentMobileNo.Location = New System.Drawing.Point(261, 92)
        Me.lblCurrentMobileNo.Name = "lblCurrentMobileNo"
        Me.lblCurrentMobileNo.Size = New System.Drawing.Size(114, 13)
        Me.lblCurrentMobileNo.TabIndex = 76
        Me.lblCurrentMobileNo.Text = "Current Mobile No."
        '
        'Button16
        '
        Me.Button16.BackgroundImage = CType(resources.GetObject("Button16.BackgroundImage"), System.Drawing.Image)
        Me.Button16.Location = New System.Drawing.Point(170, 87)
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
        Me.cmbISDCode.Location = New System.Drawing.Point(18, 88)
        Me.cmbISDCode.Name = "cmbISDCode"
        Me.cmbISDCode.Size = New System.Drawing.Size(51, 21)
        Me.cmbISDCode.TabIndex = 70
        '
        'TxtMobileNo
        '
        Me.TxtMobileNo.Location = New System.Drawing.Point(74, 88)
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
        Me.Label22.Location = New System.Drawing.Point(16, 61)
        Me.Label22.MaximumSize = New System.Drawing.Size(500, 40)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(357, 13)
        Me.Label22.TabIndex = 16
        Me.Label22.Text = "Update Company Mobile No (To Receive Notifications)"
        '
        'Button15
        '
        Me.Button15.Location = New System.Drawing.Point(497, 3)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(30, 23)
        Me.Button15.TabIndex = 15
        Me.Button15.Text = "X"
        Me.Button15.UseVisualStyleBackColor = True
        '
        'txtNewPort
        '
        Me.txtNewPort.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNewPort.Location = New System.Drawing.Point(239, 153)
        Me.txtNewPort.Name = "txtNewPort"
        Me.txtNewPort.Size = New System.Drawing.Size(46, 21)
        Me.txtNewPort.TabIndex = 8
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(198, 157)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(43, 13)
        Me.Label19.TabIndex = 7
        Me.Label19.Text = "Port : "
        '
        'txtNewIp
        '
        Me.txtNewIp.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNewIp.Location = New System.Drawing.Point(99, 153)
        Me.txtNewIp.Name = "txtNewIp"
        Me.txtNewIp.Size = New System.Drawing.Size(88, 21)
        Me.txtNewIp.TabIndex = 6
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.Red
        Me.Label16.Location = New System.Drawing.Point(18, 185)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(293, 13)
        Me.Label16.TabIndex = 5
        Me.Label16.Text = "Please ensure that Tally Server is running ?"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(19, 157)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(82, 13)
        Me.Label17.TabIndex = 4
        Me.Label17.Text = "Ip Address : "
        '
        'Button12
        '
        Me.Button12.BackgroundImage = CType(resources.GetObject("Button12.BackgroundImage"), System.Drawing.Image)
        Me.Button12.Location = New System.Drawing.Point(294, 152)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(50, 23)
        Me.Button12.TabIndex = 3
        Me.Button12.Text = "Test"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Button13
        '
        Me.Button13.BackgroundImage = CType(resources.GetObject("Button13.BackgroundImage"), System.Drawing.Image)
        Me.Button13.Location = New System.Drawing.Point(110, 208)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(75, 23)
        Me.Button13.TabIndex = 2
        Me.Button13.Text = "No"
        Me.Button13.UseVisualStyleBackColor = True
        '
        'btTallyServerUpdate
        '
        Me.btTallyServerUpdate.BackgroundImage = CType(resources.GetObject("btTallyServerUpdate.BackgroundImage"), System.Drawing.Image)
        Me.btTallyServerUpdate.Location = New System.Drawing.Point(18, 208)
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
        Me.Label18.Location = New System.Drawing.Point(16, 122)
        Me.Label18.MaximumSize = New System.Drawing.Size(258, 40)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(196, 13)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Update Tally Server Location"
        '
        'pnlLedgerPeriod
        '
        Me.pnlLedgerPeriod.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLedgerPeriod.Controls.Add(Me.cmbLedgerName)
        Me.pnlLedgerPeriod.Controls.Add(Me.btSelectLedger)
        Me.pnlLedgerPeriod.Controls.Add(Me.Label44)
        Me.pnlLedgerPeriod.Controls.Add(Me.BtSendStatement)
        Me.pnlLedgerPeriod.Controls.Add(Me.BtSendStatmentRequest)
        Me.pnlLedgerPeriod.Controls.Add(Me.Label25)
        Me.pnlLedgerPeriod.Controls.Add(Me.Label23)
        Me.pnlLedgerPeriod.Controls.Add(Me.txtToLedgerDate)
        Me.pnlLedgerPeriod.Controls.Add(Me.txtFrmLedgerDate)
        Me.pnlLedgerPeriod.Controls.Add(Me.Label24)
        Me.pnlLedgerPeriod.Controls.Add(Me.Button18)
        Me.pnlLedgerPeriod.Controls.Add(Me.BtLedgerDisplay)
        Me.pnlLedgerPeriod.Controls.Add(Me.lblHead)
        Me.pnlLedgerPeriod.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlLedgerPeriod.Location = New System.Drawing.Point(267, 214)
        Me.pnlLedgerPeriod.Name = "pnlLedgerPeriod"
        Me.pnlLedgerPeriod.Size = New System.Drawing.Size(398, 147)
        Me.pnlLedgerPeriod.TabIndex = 51
        Me.pnlLedgerPeriod.Visible = False
        '
        'cmbLedgerName
        '
        Me.cmbLedgerName.FormattingEnabled = True
        Me.cmbLedgerName.Location = New System.Drawing.Point(79, 28)
        Me.cmbLedgerName.Name = "cmbLedgerName"
        Me.cmbLedgerName.Size = New System.Drawing.Size(250, 21)
        Me.cmbLedgerName.TabIndex = 31
        '
        'btSelectLedger
        '
        Me.btSelectLedger.BackgroundImage = CType(resources.GetObject("btSelectLedger.BackgroundImage"), System.Drawing.Image)
        Me.btSelectLedger.Location = New System.Drawing.Point(332, 27)
        Me.btSelectLedger.Name = "btSelectLedger"
        Me.btSelectLedger.Size = New System.Drawing.Size(60, 23)
        Me.btSelectLedger.TabIndex = 30
        Me.btSelectLedger.Text = "Select"
        Me.btSelectLedger.UseVisualStyleBackColor = True
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.BackColor = System.Drawing.Color.Transparent
        Me.Label44.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(15, 30)
        Me.Label44.MaximumSize = New System.Drawing.Size(258, 40)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(64, 13)
        Me.Label44.TabIndex = 28
        Me.Label44.Text = "Ledger : "
        '
        'BtSendStatement
        '
        Me.BtSendStatement.BackgroundImage = CType(resources.GetObject("BtSendStatement.BackgroundImage"), System.Drawing.Image)
        Me.BtSendStatement.Location = New System.Drawing.Point(99, 114)
        Me.BtSendStatement.Name = "BtSendStatement"
        Me.BtSendStatement.Size = New System.Drawing.Size(108, 23)
        Me.BtSendStatement.TabIndex = 27
        Me.BtSendStatement.Text = "Send to Party"
        Me.BtSendStatement.UseVisualStyleBackColor = True
        Me.BtSendStatement.Visible = False
        '
        'BtSendStatmentRequest
        '
        Me.BtSendStatmentRequest.BackgroundImage = CType(resources.GetObject("BtSendStatmentRequest.BackgroundImage"), System.Drawing.Image)
        Me.BtSendStatmentRequest.Location = New System.Drawing.Point(213, 114)
        Me.BtSendStatmentRequest.Name = "BtSendStatmentRequest"
        Me.BtSendStatmentRequest.Size = New System.Drawing.Size(116, 23)
        Me.BtSendStatmentRequest.TabIndex = 26
        Me.BtSendStatmentRequest.Text = "Send Request"
        Me.BtSendStatmentRequest.UseVisualStyleBackColor = True
        Me.BtSendStatmentRequest.Visible = False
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
        Me.Label23.Location = New System.Drawing.Point(162, 82)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(33, 13)
        Me.Label23.TabIndex = 24
        Me.Label23.Text = "To : "
        '
        'txtToLedgerDate
        '
        Me.txtToLedgerDate.Location = New System.Drawing.Point(199, 78)
        Me.txtToLedgerDate.Mask = "00-00-0000"
        Me.txtToLedgerDate.Name = "txtToLedgerDate"
        Me.txtToLedgerDate.Size = New System.Drawing.Size(75, 21)
        Me.txtToLedgerDate.TabIndex = 23
        '
        'txtFrmLedgerDate
        '
        Me.txtFrmLedgerDate.Location = New System.Drawing.Point(67, 78)
        Me.txtFrmLedgerDate.Mask = "00-00-0000"
        Me.txtFrmLedgerDate.Name = "txtFrmLedgerDate"
        Me.txtFrmLedgerDate.Size = New System.Drawing.Size(76, 21)
        Me.txtFrmLedgerDate.TabIndex = 22
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(19, 82)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(49, 13)
        Me.Label24.TabIndex = 4
        Me.Label24.Text = "From : "
        '
        'Button18
        '
        Me.Button18.BackgroundImage = CType(resources.GetObject("Button18.BackgroundImage"), System.Drawing.Image)
        Me.Button18.Location = New System.Drawing.Point(357, 2)
        Me.Button18.Name = "Button18"
        Me.Button18.Size = New System.Drawing.Size(35, 23)
        Me.Button18.TabIndex = 2
        Me.Button18.Text = "&X"
        Me.Button18.UseVisualStyleBackColor = True
    End Sub

End Class
