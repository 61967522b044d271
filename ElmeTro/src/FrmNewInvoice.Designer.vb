Partial Class FrmNewInvoice
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmNewInvoice))
        Me.PnlInvoice = New System.Windows.Forms.Panel()
        Me.PnlItemMain = New System.Windows.Forms.Panel()
        Me.PnlDescription = New System.Windows.Forms.Panel()
        Me.gvItemDesc = New FlexCell.Grid()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblDescCount = New System.Windows.Forms.Label()
        Me.PnlBatchDetail = New System.Windows.Forms.Panel()
        Me.gvBatchDetail = New FlexCell.Grid()
        Me.pnlItemDetailInner = New System.Windows.Forms.Panel()
        Me.GvItemDetail = New FlexCell.Grid()
        Me.PnlTotalMid = New System.Windows.Forms.Panel()
        Me.lblTotalAmount = New System.Windows.Forms.Label()
        Me.PnlTaxDetail = New System.Windows.Forms.Panel()
        Me.gvTaxDetail = New FlexCell.Grid()
        Me.pnlSalesHeader = New System.Windows.Forms.Panel()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.txtVoucherDate = New System.Windows.Forms.DateTimePicker()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblAccID = New System.Windows.Forms.Label()
        Me.lblServerUrl = New System.Windows.Forms.Label()
        Me.lblXmlOut = New System.Windows.Forms.Label()
        Me.lblVoucherNumber = New System.Windows.Forms.Label()
        Me.lblGuid = New System.Windows.Forms.Label()
        Me.lblMasterID = New System.Windows.Forms.Label()
        Me.lblInvoiceTypeAddEdit = New System.Windows.Forms.Label()
        Me.txtRefNo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CmbLedgerName = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CmbPartyName = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtVoucherDateOld = New System.Windows.Forms.MaskedTextBox()
        Me.lblVDateInbox = New System.Windows.Forms.Label()
        Me.txtVoucherNo = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbVoucherType = New System.Windows.Forms.ComboBox()
        Me.lblVouhcerType = New System.Windows.Forms.Label()
        Me.PnlSalesFooter = New System.Windows.Forms.Panel()
        Me.PnlSave = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PnlFooteLeft = New System.Windows.Forms.Panel()
        Me.txtNarration = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblTaxes = New System.Windows.Forms.Label()
        Me.lblNetAmount = New System.Windows.Forms.Label()
        Me.pnlLoading = New System.Windows.Forms.Panel()
        Me.lblLoading = New System.Windows.Forms.Label()
        Me.PnlInvoice.SuspendLayout()
        Me.PnlItemMain.SuspendLayout()
        Me.PnlDescription.SuspendLayout()
        Me.PnlBatchDetail.SuspendLayout()
        Me.pnlItemDetailInner.SuspendLayout()
        Me.PnlTotalMid.SuspendLayout()
        Me.PnlTaxDetail.SuspendLayout()
        Me.pnlSalesHeader.SuspendLayout()
        Me.PnlSalesFooter.SuspendLayout()
        Me.PnlSave.SuspendLayout()
        Me.PnlFooteLeft.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlLoading.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlInvoice
        '
        Me.PnlInvoice.Controls.Add(Me.PnlItemMain)
        Me.PnlInvoice.Controls.Add(Me.pnlSalesHeader)
        Me.PnlInvoice.Controls.Add(Me.PnlSalesFooter)
        Me.PnlInvoice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlInvoice.Location = New System.Drawing.Point(5, 5)
        Me.PnlInvoice.Name = "PnlInvoice"
        Me.PnlInvoice.Size = New System.Drawing.Size(938, 548)
        Me.PnlInvoice.TabIndex = 2
        '
        'PnlItemMain
        '
        Me.PnlItemMain.Controls.Add(Me.PnlDescription)
        Me.PnlItemMain.Controls.Add(Me.PnlBatchDetail)
        Me.PnlItemMain.Controls.Add(Me.pnlItemDetailInner)
        Me.PnlItemMain.Controls.Add(Me.PnlTotalMid)
        Me.PnlItemMain.Controls.Add(Me.PnlTaxDetail)
        Me.PnlItemMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlItemMain.Location = New System.Drawing.Point(0, 67)
        Me.PnlItemMain.Name = "PnlItemMain"
        Me.PnlItemMain.Size = New System.Drawing.Size(938, 387)
        Me.PnlItemMain.TabIndex = 1
        '
        'PnlDescription
        '
        Me.PnlDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlDescription.Controls.Add(Me.gvItemDesc)
        Me.PnlDescription.Controls.Add(Me.Label8)
        Me.PnlDescription.Controls.Add(Me.lblDescCount)
        Me.PnlDescription.Location = New System.Drawing.Point(199, -7)
        Me.PnlDescription.Name = "PnlDescription"
        Me.PnlDescription.Padding = New System.Windows.Forms.Padding(10)
        Me.PnlDescription.Size = New System.Drawing.Size(350, 350)
        Me.PnlDescription.TabIndex = 8
        Me.PnlDescription.Visible = False
        '
        'gvItemDesc
        '
        Me.gvItemDesc.AutoSize = True
        Me.gvItemDesc.BackColorBkg = System.Drawing.Color.White
        Me.gvItemDesc.BorderStyle = FlexCell.BorderStyleEnum.FixedSingle
        Me.gvItemDesc.CheckedImage = CType(resources.GetObject("gvItemDesc.CheckedImage"), System.Drawing.Bitmap)
        Me.gvItemDesc.Cols = 2
        Me.gvItemDesc.DefaultFont = New System.Drawing.Font("Verdana", 9.0!)
        Me.gvItemDesc.DefaultRowHeight = CType(25, Short)
        Me.gvItemDesc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvItemDesc.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.gvItemDesc.GridLiness = True
        Me.gvItemDesc.Location = New System.Drawing.Point(10, 10)
        Me.gvItemDesc.Name = "gvItemDesc"
        Me.gvItemDesc.Padding = New System.Windows.Forms.Padding(10)
        Me.gvItemDesc.Rows = 2
        Me.gvItemDesc.Size = New System.Drawing.Size(328, 268)
        Me.gvItemDesc.TabIndex = 7
        Me.gvItemDesc.UncheckedImage = CType(resources.GetObject("gvItemDesc.UncheckedImage"), System.Drawing.Bitmap)
        '
        'Label8
        '
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(10, 278)
        Me.Label8.Name = "Label8"
        Me.Label8.Padding = New System.Windows.Forms.Padding(5)
        Me.Label8.Size = New System.Drawing.Size(328, 30)
        Me.Label8.TabIndex = 71
        Me.Label8.Text = "Delete Row : Ctrl + Del"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDescCount
        '
        Me.lblDescCount.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblDescCount.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescCount.Location = New System.Drawing.Point(10, 308)
        Me.lblDescCount.Name = "lblDescCount"
        Me.lblDescCount.Padding = New System.Windows.Forms.Padding(5)
        Me.lblDescCount.Size = New System.Drawing.Size(328, 30)
        Me.lblDescCount.TabIndex = 70
        Me.lblDescCount.Text = "Count : 0"
        Me.lblDescCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PnlBatchDetail
        '
        Me.PnlBatchDetail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlBatchDetail.Controls.Add(Me.gvBatchDetail)
        Me.PnlBatchDetail.Location = New System.Drawing.Point(85, 0)
        Me.PnlBatchDetail.Name = "PnlBatchDetail"
        Me.PnlBatchDetail.Padding = New System.Windows.Forms.Padding(10)
        Me.PnlBatchDetail.Size = New System.Drawing.Size(780, 300)
        Me.PnlBatchDetail.TabIndex = 12
        Me.PnlBatchDetail.Visible = False
        '
        'gvBatchDetail
        '
        Me.gvBatchDetail.AutoSize = True
        Me.gvBatchDetail.BackColorBkg = System.Drawing.Color.White
        Me.gvBatchDetail.BorderStyle = FlexCell.BorderStyleEnum.FixedSingle
        Me.gvBatchDetail.CheckedImage = CType(resources.GetObject("gvBatchDetail.CheckedImage"), System.Drawing.Bitmap)
        Me.gvBatchDetail.Cols = 7
        Me.gvBatchDetail.DefaultFont = New System.Drawing.Font("Verdana", 9.0!)
        Me.gvBatchDetail.DefaultRowHeight = CType(25, Short)
        Me.gvBatchDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvBatchDetail.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.gvBatchDetail.GridLiness = True
        Me.gvBatchDetail.Location = New System.Drawing.Point(10, 10)
        Me.gvBatchDetail.MultiSelect = False
        Me.gvBatchDetail.Name = "gvBatchDetail"
        Me.gvBatchDetail.Padding = New System.Windows.Forms.Padding(10)
        Me.gvBatchDetail.Rows = 2
        Me.gvBatchDetail.Size = New System.Drawing.Size(758, 278)
        Me.gvBatchDetail.TabIndex = 7
        Me.gvBatchDetail.UncheckedImage = CType(resources.GetObject("gvBatchDetail.UncheckedImage"), System.Drawing.Bitmap)
        '
        'pnlItemDetailInner
        '
        Me.pnlItemDetailInner.Controls.Add(Me.GvItemDetail)
        Me.pnlItemDetailInner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlItemDetailInner.Location = New System.Drawing.Point(0, 0)
        Me.pnlItemDetailInner.Name = "pnlItemDetailInner"
        Me.pnlItemDetailInner.Size = New System.Drawing.Size(938, 195)
        Me.pnlItemDetailInner.TabIndex = 11
        '
        'GvItemDetail
        '
        Me.GvItemDetail.AutoSize = True
        Me.GvItemDetail.BackColorActiveCellSel = System.Drawing.Color.OrangeRed
        Me.GvItemDetail.BackColorBkg = System.Drawing.Color.White
        Me.GvItemDetail.BackColorSel = System.Drawing.Color.Coral
        Me.GvItemDetail.BorderStyle = FlexCell.BorderStyleEnum.FixedSingle
        Me.GvItemDetail.CheckedImage = CType(resources.GetObject("GvItemDetail.CheckedImage"), System.Drawing.Bitmap)
        Me.GvItemDetail.Cols = 8
        Me.GvItemDetail.DefaultFont = New System.Drawing.Font("Verdana", 9.0!)
        Me.GvItemDetail.DefaultRowHeight = CType(25, Short)
        Me.GvItemDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GvItemDetail.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.GvItemDetail.GridLiness = True
        Me.GvItemDetail.Location = New System.Drawing.Point(0, 0)
        Me.GvItemDetail.MultiSelect = False
        Me.GvItemDetail.Name = "GvItemDetail"
        Me.GvItemDetail.Padding = New System.Windows.Forms.Padding(10)
        Me.GvItemDetail.Rows = 2
        Me.GvItemDetail.Size = New System.Drawing.Size(938, 195)
        Me.GvItemDetail.TabIndex = 7
        Me.GvItemDetail.UncheckedImage = CType(resources.GetObject("GvItemDetail.UncheckedImage"), System.Drawing.Bitmap)
        '
        'PnlTotalMid
        '
        Me.PnlTotalMid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlTotalMid.Controls.Add(Me.lblTotalAmount)
        Me.PnlTotalMid.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlTotalMid.Location = New System.Drawing.Point(0, 195)
        Me.PnlTotalMid.Name = "PnlTotalMid"
        Me.PnlTotalMid.Padding = New System.Windows.Forms.Padding(4)
        Me.PnlTotalMid.Size = New System.Drawing.Size(938, 50)
        Me.PnlTotalMid.TabIndex = 9
        '
        'lblTotalAmount
        '
        Me.lblTotalAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTotalAmount.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalAmount.Location = New System.Drawing.Point(4, 4)
        Me.lblTotalAmount.Name = "lblTotalAmount"
        Me.lblTotalAmount.Padding = New System.Windows.Forms.Padding(5)
        Me.lblTotalAmount.Size = New System.Drawing.Size(928, 40)
        Me.lblTotalAmount.TabIndex = 69
        Me.lblTotalAmount.Text = "Total : 0.00"
        Me.lblTotalAmount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PnlTaxDetail
        '
        Me.PnlTaxDetail.Controls.Add(Me.gvTaxDetail)
        Me.PnlTaxDetail.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlTaxDetail.Location = New System.Drawing.Point(0, 245)
        Me.PnlTaxDetail.Name = "PnlTaxDetail"
        Me.PnlTaxDetail.Size = New System.Drawing.Size(938, 142)
        Me.PnlTaxDetail.TabIndex = 10
        '
        'gvTaxDetail
        '
        Me.gvTaxDetail.AutoSize = True
        Me.gvTaxDetail.BackColorBkg = System.Drawing.Color.White
        Me.gvTaxDetail.BorderStyle = FlexCell.BorderStyleEnum.FixedSingle
        Me.gvTaxDetail.CheckedImage = CType(resources.GetObject("gvTaxDetail.CheckedImage"), System.Drawing.Bitmap)
        Me.gvTaxDetail.Cols = 4
        Me.gvTaxDetail.DefaultFont = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvTaxDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvTaxDetail.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvTaxDetail.GridLiness = True
        Me.gvTaxDetail.Location = New System.Drawing.Point(0, 0)
        Me.gvTaxDetail.MultiSelect = False
        Me.gvTaxDetail.Name = "gvTaxDetail"
        Me.gvTaxDetail.Rows = 2
        Me.gvTaxDetail.Size = New System.Drawing.Size(938, 142)
        Me.gvTaxDetail.TabIndex = 8
        Me.gvTaxDetail.UncheckedImage = CType(resources.GetObject("gvTaxDetail.UncheckedImage"), System.Drawing.Bitmap)
        '
        'pnlSalesHeader
        '
        Me.pnlSalesHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSalesHeader.Controls.Add(Me.Button4)
        Me.pnlSalesHeader.Controls.Add(Me.Button3)
        Me.pnlSalesHeader.Controls.Add(Me.txtVoucherDate)
        Me.pnlSalesHeader.Controls.Add(Me.Button2)
        Me.pnlSalesHeader.Controls.Add(Me.Button1)
        Me.pnlSalesHeader.Controls.Add(Me.lblAccID)
        Me.pnlSalesHeader.Controls.Add(Me.lblServerUrl)
        Me.pnlSalesHeader.Controls.Add(Me.lblXmlOut)
        Me.pnlSalesHeader.Controls.Add(Me.lblVoucherNumber)
        Me.pnlSalesHeader.Controls.Add(Me.lblGuid)
        Me.pnlSalesHeader.Controls.Add(Me.lblMasterID)
        Me.pnlSalesHeader.Controls.Add(Me.lblInvoiceTypeAddEdit)
        Me.pnlSalesHeader.Controls.Add(Me.txtRefNo)
        Me.pnlSalesHeader.Controls.Add(Me.Label4)
        Me.pnlSalesHeader.Controls.Add(Me.CmbLedgerName)
        Me.pnlSalesHeader.Controls.Add(Me.Label3)
        Me.pnlSalesHeader.Controls.Add(Me.CmbPartyName)
        Me.pnlSalesHeader.Controls.Add(Me.Label2)
        Me.pnlSalesHeader.Controls.Add(Me.txtVoucherDateOld)
        Me.pnlSalesHeader.Controls.Add(Me.lblVDateInbox)
        Me.pnlSalesHeader.Controls.Add(Me.txtVoucherNo)
        Me.pnlSalesHeader.Controls.Add(Me.Label1)
        Me.pnlSalesHeader.Controls.Add(Me.cmbVoucherType)
        Me.pnlSalesHeader.Controls.Add(Me.lblVouhcerType)
        Me.pnlSalesHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSalesHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlSalesHeader.Name = "pnlSalesHeader"
        Me.pnlSalesHeader.Size = New System.Drawing.Size(938, 67)
        Me.pnlSalesHeader.TabIndex = 0
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.Location = New System.Drawing.Point(860, 6)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(56, 23)
        Me.Button4.TabIndex = 80
        Me.Button4.Text = "Print"
        Me.Button4.UseVisualStyleBackColor = True
        Me.Button4.Visible = False
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(763, 33)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(153, 23)
        Me.Button3.TabIndex = 79
        Me.Button3.Text = "Syncronize Voucher"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'txtVoucherDate
        '
        Me.txtVoucherDate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVoucherDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.txtVoucherDate.Location = New System.Drawing.Point(265, 6)
        Me.txtVoucherDate.Name = "txtVoucherDate"
        Me.txtVoucherDate.Size = New System.Drawing.Size(75, 21)
        Me.txtVoucherDate.TabIndex = 1
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(636, 6)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(59, 23)
        Me.Button2.TabIndex = 78
        Me.Button2.Text = "Load"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(345, 6)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(59, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Load"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'lblAccID
        '
        Me.lblAccID.AutoSize = True
        Me.lblAccID.BackColor = System.Drawing.Color.Transparent
        Me.lblAccID.Location = New System.Drawing.Point(781, 26)
        Me.lblAccID.Name = "lblAccID"
        Me.lblAccID.Size = New System.Drawing.Size(50, 13)
        Me.lblAccID.TabIndex = 77
        Me.lblAccID.Text = "MasterID"
        Me.lblAccID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblAccID.Visible = False
        '
        'lblServerUrl
        '
        Me.lblServerUrl.AutoSize = True
        Me.lblServerUrl.BackColor = System.Drawing.Color.Transparent
        Me.lblServerUrl.Location = New System.Drawing.Point(792, 26)
        Me.lblServerUrl.Name = "lblServerUrl"
        Me.lblServerUrl.Size = New System.Drawing.Size(0, 13)
        Me.lblServerUrl.TabIndex = 76
        Me.lblServerUrl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblServerUrl.Visible = False
        '
        'lblXmlOut
        '
        Me.lblXmlOut.AutoSize = True
        Me.lblXmlOut.BackColor = System.Drawing.Color.Transparent
        Me.lblXmlOut.Location = New System.Drawing.Point(814, 12)
        Me.lblXmlOut.Name = "lblXmlOut"
        Me.lblXmlOut.Size = New System.Drawing.Size(39, 13)
        Me.lblXmlOut.TabIndex = 75
        Me.lblXmlOut.Text = "xmlOut"
        Me.lblXmlOut.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblXmlOut.Visible = False
        '
        'lblVoucherNumber
        '
        Me.lblVoucherNumber.AutoSize = True
        Me.lblVoucherNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblVoucherNumber.Location = New System.Drawing.Point(873, 42)
        Me.lblVoucherNumber.Name = "lblVoucherNumber"
        Me.lblVoucherNumber.Size = New System.Drawing.Size(94, 13)
        Me.lblVoucherNumber.TabIndex = 74
        Me.lblVoucherNumber.Text = "lblVoucherNumber"
        Me.lblVoucherNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblVoucherNumber.Visible = False
        '
        'lblGuid
        '
        Me.lblGuid.AutoSize = True
        Me.lblGuid.BackColor = System.Drawing.Color.Transparent
        Me.lblGuid.Location = New System.Drawing.Point(873, 26)
        Me.lblGuid.Name = "lblGuid"
        Me.lblGuid.Size = New System.Drawing.Size(34, 13)
        Me.lblGuid.TabIndex = 73
        Me.lblGuid.Text = "GUID"
        Me.lblGuid.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblGuid.Visible = False
        '
        'lblMasterID
        '
        Me.lblMasterID.AutoSize = True
        Me.lblMasterID.BackColor = System.Drawing.Color.Transparent
        Me.lblMasterID.Location = New System.Drawing.Point(819, 41)
        Me.lblMasterID.Name = "lblMasterID"
        Me.lblMasterID.Size = New System.Drawing.Size(50, 13)
        Me.lblMasterID.TabIndex = 72
        Me.lblMasterID.Text = "MasterID"
        Me.lblMasterID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblMasterID.Visible = False
        '
        'lblInvoiceTypeAddEdit
        '
        Me.lblInvoiceTypeAddEdit.AutoSize = True
        Me.lblInvoiceTypeAddEdit.BackColor = System.Drawing.Color.Transparent
        Me.lblInvoiceTypeAddEdit.Location = New System.Drawing.Point(837, 26)
        Me.lblInvoiceTypeAddEdit.Name = "lblInvoiceTypeAddEdit"
        Me.lblInvoiceTypeAddEdit.Size = New System.Drawing.Size(26, 13)
        Me.lblInvoiceTypeAddEdit.TabIndex = 71
        Me.lblInvoiceTypeAddEdit.Text = "Add"
        Me.lblInvoiceTypeAddEdit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblInvoiceTypeAddEdit.Visible = False
        '
        'txtRefNo
        '
        Me.txtRefNo.Location = New System.Drawing.Point(761, 8)
        Me.txtRefNo.Name = "txtRefNo"
        Me.txtRefNo.Size = New System.Drawing.Size(58, 20)
        Me.txtRefNo.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(710, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 12)
        Me.Label4.TabIndex = 70
        Me.Label4.Text = "Ref. No."
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CmbLedgerName
        '
        Me.CmbLedgerName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbLedgerName.FormattingEnabled = True
        Me.CmbLedgerName.Location = New System.Drawing.Point(511, 34)
        Me.CmbLedgerName.Name = "CmbLedgerName"
        Me.CmbLedgerName.Size = New System.Drawing.Size(246, 21)
        Me.CmbLedgerName.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(431, 38)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 12)
        Me.Label3.TabIndex = 68
        Me.Label3.Text = "Sales Ledger"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CmbPartyName
        '
        Me.CmbPartyName.FormattingEnabled = True
        Me.CmbPartyName.Location = New System.Drawing.Point(99, 34)
        Me.CmbPartyName.Name = "CmbPartyName"
        Me.CmbPartyName.Size = New System.Drawing.Size(304, 21)
        Me.CmbPartyName.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 38)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 12)
        Me.Label2.TabIndex = 66
        Me.Label2.Text = "Party Name : "
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtVoucherDateOld
        '
        Me.txtVoucherDateOld.Location = New System.Drawing.Point(266, 7)
        Me.txtVoucherDateOld.Mask = "00-00-0000"
        Me.txtVoucherDateOld.Name = "txtVoucherDateOld"
        Me.txtVoucherDateOld.Size = New System.Drawing.Size(73, 20)
        Me.txtVoucherDateOld.TabIndex = 1
        Me.txtVoucherDateOld.ValidatingType = GetType(Date)
        Me.txtVoucherDateOld.Visible = False
        '
        'lblVDateInbox
        '
        Me.lblVDateInbox.AutoSize = True
        Me.lblVDateInbox.BackColor = System.Drawing.Color.Transparent
        Me.lblVDateInbox.Location = New System.Drawing.Point(236, 11)
        Me.lblVDateInbox.Name = "lblVDateInbox"
        Me.lblVDateInbox.Size = New System.Drawing.Size(30, 13)
        Me.lblVDateInbox.TabIndex = 64
        Me.lblVDateInbox.Text = "Date"
        Me.lblVDateInbox.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtVoucherNo
        '
        Me.txtVoucherNo.Enabled = False
        Me.txtVoucherNo.Location = New System.Drawing.Point(511, 7)
        Me.txtVoucherNo.Name = "txtVoucherNo"
        Me.txtVoucherNo.Size = New System.Drawing.Size(120, 21)
        Me.txtVoucherNo.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(431, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 12)
        Me.Label1.TabIndex = 62
        Me.Label1.Text = "Voucher No."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbVoucherType
        '
        Me.cmbVoucherType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVoucherType.FormattingEnabled = True
        Me.cmbVoucherType.Location = New System.Drawing.Point(99, 7)
        Me.cmbVoucherType.Name = "cmbVoucherType"
        Me.cmbVoucherType.Size = New System.Drawing.Size(131, 21)
        Me.cmbVoucherType.TabIndex = 0
        '
        'lblVouhcerType
        '
        Me.lblVouhcerType.AutoSize = True
        Me.lblVouhcerType.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVouhcerType.Location = New System.Drawing.Point(6, 11)
        Me.lblVouhcerType.Name = "lblVouhcerType"
        Me.lblVouhcerType.Size = New System.Drawing.Size(92, 12)
        Me.lblVouhcerType.TabIndex = 60
        Me.lblVouhcerType.Text = "Vouhcer Type : "
        Me.lblVouhcerType.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'PnlSalesFooter
        '
        Me.PnlSalesFooter.Controls.Add(Me.PnlSave)
        Me.PnlSalesFooter.Controls.Add(Me.PnlFooteLeft)
        Me.PnlSalesFooter.Controls.Add(Me.Panel1)
        Me.PnlSalesFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlSalesFooter.Location = New System.Drawing.Point(0, 454)
        Me.PnlSalesFooter.Name = "PnlSalesFooter"
        Me.PnlSalesFooter.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlSalesFooter.Size = New System.Drawing.Size(938, 94)
        Me.PnlSalesFooter.TabIndex = 1
        '
        'PnlSave
        '
        Me.PnlSave.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlSave.Controls.Add(Me.Label7)
        Me.PnlSave.Controls.Add(Me.Label6)
        Me.PnlSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlSave.Location = New System.Drawing.Point(467, 3)
        Me.PnlSave.Name = "PnlSave"
        Me.PnlSave.Size = New System.Drawing.Size(225, 88)
        Me.PnlSave.TabIndex = 76
        Me.PnlSave.Visible = False
        '
        'Label7
        '
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Red
        Me.Label7.Location = New System.Drawing.Point(0, 26)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(223, 60)
        Me.Label7.TabIndex = 76
        Me.Label7.Text = "Yes or No"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(0, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(223, 26)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Accept ?"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PnlFooteLeft
        '
        Me.PnlFooteLeft.Controls.Add(Me.txtNarration)
        Me.PnlFooteLeft.Controls.Add(Me.Label5)
        Me.PnlFooteLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PnlFooteLeft.Location = New System.Drawing.Point(3, 3)
        Me.PnlFooteLeft.Name = "PnlFooteLeft"
        Me.PnlFooteLeft.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlFooteLeft.Size = New System.Drawing.Size(464, 88)
        Me.PnlFooteLeft.TabIndex = 75
        '
        'txtNarration
        '
        Me.txtNarration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNarration.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNarration.Location = New System.Drawing.Point(3, 29)
        Me.txtNarration.Multiline = True
        Me.txtNarration.Name = "txtNarration"
        Me.txtNarration.Size = New System.Drawing.Size(458, 56)
        Me.txtNarration.TabIndex = 73
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(3, 3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(458, 26)
        Me.Label5.TabIndex = 74
        Me.Label5.Text = "Narration"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblTaxes)
        Me.Panel1.Controls.Add(Me.lblNetAmount)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(692, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(243, 88)
        Me.Panel1.TabIndex = 74
        '
        'lblTaxes
        '
        Me.lblTaxes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTaxes.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTaxes.Location = New System.Drawing.Point(0, 0)
        Me.lblTaxes.Name = "lblTaxes"
        Me.lblTaxes.Padding = New System.Windows.Forms.Padding(5)
        Me.lblTaxes.Size = New System.Drawing.Size(243, 48)
        Me.lblTaxes.TabIndex = 75
        Me.lblTaxes.Text = "Taxes && Charges : 0.00"
        Me.lblTaxes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblNetAmount
        '
        Me.lblNetAmount.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblNetAmount.Font = New System.Drawing.Font("Verdana", 11.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNetAmount.Location = New System.Drawing.Point(0, 48)
        Me.lblNetAmount.Name = "lblNetAmount"
        Me.lblNetAmount.Padding = New System.Windows.Forms.Padding(5)
        Me.lblNetAmount.Size = New System.Drawing.Size(243, 40)
        Me.lblNetAmount.TabIndex = 76
        Me.lblNetAmount.Text = "Net Amount : 0.00"
        Me.lblNetAmount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlLoading
        '
        Me.pnlLoading.BackColor = System.Drawing.Color.Transparent
        Me.pnlLoading.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLoading.Controls.Add(Me.lblLoading)
        Me.pnlLoading.Location = New System.Drawing.Point(327, 264)
        Me.pnlLoading.Name = "pnlLoading"
        Me.pnlLoading.Size = New System.Drawing.Size(406, 28)
        Me.pnlLoading.TabIndex = 3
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
        'FrmNewInvoice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(948, 558)
        Me.Controls.Add(Me.pnlLoading)
        Me.Controls.Add(Me.PnlInvoice)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FrmNewInvoice"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "127.0.0.1:9000"
        Me.Text = "Sample Traders"
        Me.PnlInvoice.ResumeLayout(False)
        Me.PnlItemMain.ResumeLayout(False)
        Me.PnlDescription.ResumeLayout(False)
        Me.PnlDescription.PerformLayout()
        Me.PnlBatchDetail.ResumeLayout(False)
        Me.PnlBatchDetail.PerformLayout()
        Me.pnlItemDetailInner.ResumeLayout(False)
        Me.pnlItemDetailInner.PerformLayout()
        Me.PnlTotalMid.ResumeLayout(False)
        Me.PnlTaxDetail.ResumeLayout(False)
        Me.PnlTaxDetail.PerformLayout()
        Me.pnlSalesHeader.ResumeLayout(False)
        Me.pnlSalesHeader.PerformLayout()
        Me.PnlSalesFooter.ResumeLayout(False)
        Me.PnlSave.ResumeLayout(False)
        Me.PnlFooteLeft.ResumeLayout(False)
        Me.PnlFooteLeft.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.pnlLoading.ResumeLayout(False)
        Me.pnlLoading.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
