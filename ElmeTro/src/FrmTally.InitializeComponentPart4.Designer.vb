Partial Class FrmTally
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTally))
        Me.BtLedgerDisplay.BackgroundImage = CType(resources.GetObject("BtLedgerDisplay.BackgroundImage"), System.Drawing.Image)
        Me.BtLedgerDisplay.Location = New System.Drawing.Point(18, 114)
        Me.BtLedgerDisplay.Name = "BtLedgerDisplay"
        Me.BtLedgerDisplay.Size = New System.Drawing.Size(75, 23)
        Me.BtLedgerDisplay.TabIndex = 24
        Me.BtLedgerDisplay.Text = "Display"
        Me.BtLedgerDisplay.UseVisualStyleBackColor = True
        '
        'lblHead
        '
        Me.lblHead.AutoSize = True
        Me.lblHead.BackColor = System.Drawing.Color.Transparent
        Me.lblHead.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHead.Location = New System.Drawing.Point(16, 57)
        Me.lblHead.MaximumSize = New System.Drawing.Size(258, 40)
        Me.lblHead.Name = "lblHead"
        Me.lblHead.Size = New System.Drawing.Size(89, 13)
        Me.lblHead.TabIndex = 0
        Me.lblHead.Text = "Date Range :"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'pnlImg
        '
        Me.pnlImg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlImg.Controls.Add(Me.Panel21)
        Me.pnlImg.Controls.Add(Me.Panel20)
        Me.pnlImg.Controls.Add(Me.lblLoadImg)
        Me.pnlImg.Location = New System.Drawing.Point(103, 84)
        Me.pnlImg.Name = "pnlImg"
        Me.pnlImg.Size = New System.Drawing.Size(589, 400)
        Me.pnlImg.TabIndex = 53
        Me.pnlImg.Visible = False
        '
        'Panel21
        '
        Me.Panel21.Controls.Add(Me.cmbExpInboxGroupHead)
        Me.Panel21.Controls.Add(Me.Button21)
        Me.Panel21.Controls.Add(Me.Button35)
        Me.Panel21.Controls.Add(Me.txtExpInboxAmount)
        Me.Panel21.Controls.Add(Me.cmbExpInboxLedgerName)
        Me.Panel21.Controls.Add(Me.Label48)
        Me.Panel21.Controls.Add(Me.Label47)
        Me.Panel21.Controls.Add(Me.Label46)
        Me.Panel21.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel21.Location = New System.Drawing.Point(0, 0)
        Me.Panel21.Name = "Panel21"
        Me.Panel21.Size = New System.Drawing.Size(587, 129)
        Me.Panel21.TabIndex = 59
        '
        'cmbExpInboxGroupHead
        '
        Me.cmbExpInboxGroupHead.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbExpInboxGroupHead.FormattingEnabled = True
        Me.cmbExpInboxGroupHead.Location = New System.Drawing.Point(124, 51)
        Me.cmbExpInboxGroupHead.Name = "cmbExpInboxGroupHead"
        Me.cmbExpInboxGroupHead.Size = New System.Drawing.Size(227, 21)
        Me.cmbExpInboxGroupHead.TabIndex = 62
        '
        'Button21
        '
        Me.Button21.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button21.Location = New System.Drawing.Point(360, 12)
        Me.Button21.Name = "Button21"
        Me.Button21.Size = New System.Drawing.Size(65, 23)
        Me.Button21.TabIndex = 65
        Me.Button21.Text = "&Refresh"
        Me.Button21.UseVisualStyleBackColor = True
        '
        'Button35
        '
        Me.Button35.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button35.Location = New System.Drawing.Point(286, 88)
        Me.Button35.Name = "Button35"
        Me.Button35.Size = New System.Drawing.Size(65, 23)
        Me.Button35.TabIndex = 64
        Me.Button35.Text = "&Update"
        Me.Button35.UseVisualStyleBackColor = True
        '
        'txtExpInboxAmount
        '
        Me.txtExpInboxAmount.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExpInboxAmount.ForeColor = System.Drawing.Color.Black
        Me.txtExpInboxAmount.Location = New System.Drawing.Point(125, 89)
        Me.txtExpInboxAmount.Name = "txtExpInboxAmount"
        Me.txtExpInboxAmount.Size = New System.Drawing.Size(154, 21)
        Me.txtExpInboxAmount.TabIndex = 63
        Me.txtExpInboxAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmbExpInboxLedgerName
        '
        Me.cmbExpInboxLedgerName.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbExpInboxLedgerName.FormattingEnabled = True
        Me.cmbExpInboxLedgerName.Location = New System.Drawing.Point(125, 13)
        Me.cmbExpInboxLedgerName.Name = "cmbExpInboxLedgerName"
        Me.cmbExpInboxLedgerName.Size = New System.Drawing.Size(227, 21)
        Me.cmbExpInboxLedgerName.TabIndex = 61
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(8, 90)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(75, 17)
        Me.Label48.TabIndex = 60
        Me.Label48.Text = "Amount :"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(8, 51)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(103, 17)
        Me.Label47.TabIndex = 59
        Me.Label47.Text = "Group Head :"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label46.Location = New System.Drawing.Point(8, 12)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(111, 17)
        Me.Label46.TabIndex = 58
        Me.Label46.Text = "Ledger Name :"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel20
        '
        Me.Panel20.Controls.Add(Me.pnlpicProof)
        Me.Panel20.Controls.Add(Me.LvExpImageList)
        Me.Panel20.Controls.Add(Me.Panel22)
        Me.Panel20.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel20.Location = New System.Drawing.Point(0, 129)
        Me.Panel20.Name = "Panel20"
        Me.Panel20.Size = New System.Drawing.Size(587, 269)
        Me.Panel20.TabIndex = 58
        '
        'pnlpicProof
        '
        Me.pnlpicProof.AutoScroll = True
        Me.pnlpicProof.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlpicProof.Controls.Add(Me.picProof)
        Me.pnlpicProof.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlpicProof.Location = New System.Drawing.Point(189, 0)
        Me.pnlpicProof.Name = "pnlpicProof"
        Me.pnlpicProof.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlpicProof.Size = New System.Drawing.Size(398, 234)
        Me.pnlpicProof.TabIndex = 59
        '
        'picProof
        '
        Me.picProof.ErrorImage = My.Resources.Resources.small_logo_New
        Me.picProof.InitialImage = My.Resources.Resources.small_logo_New
        Me.picProof.Location = New System.Drawing.Point(5, 5)
        Me.picProof.Name = "picProof"
        Me.picProof.Size = New System.Drawing.Size(386, 222)
        Me.picProof.TabIndex = 55
        Me.picProof.TabStop = False
        '
        'LvExpImageList
        '
        Me.LvExpImageList.Dock = System.Windows.Forms.DockStyle.Left
        Me.LvExpImageList.FullRowSelect = True
        Me.LvExpImageList.Location = New System.Drawing.Point(0, 0)
        Me.LvExpImageList.Name = "LvExpImageList"
        Me.LvExpImageList.Size = New System.Drawing.Size(189, 234)
        Me.LvExpImageList.TabIndex = 55
        Me.LvExpImageList.UseCompatibleStateImageBehavior = False
        '
        'Panel22
        '
        Me.Panel22.Controls.Add(Me.Button34)
        Me.Panel22.Controls.Add(Me.Button22)
        Me.Panel22.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel22.Location = New System.Drawing.Point(0, 234)
        Me.Panel22.Name = "Panel22"
        Me.Panel22.Size = New System.Drawing.Size(587, 35)
        Me.Panel22.TabIndex = 58
        '
        'Button34
        '
        Me.Button34.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button34.Location = New System.Drawing.Point(98, 6)
        Me.Button34.Name = "Button34"
        Me.Button34.Size = New System.Drawing.Size(61, 23)
        Me.Button34.TabIndex = 65
        Me.Button34.Text = "&Close"
        Me.Button34.UseVisualStyleBackColor = True
        '
        'Button22
        '
        Me.Button22.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button22.Location = New System.Drawing.Point(6, 6)
        Me.Button22.Name = "Button22"
        Me.Button22.Size = New System.Drawing.Size(89, 23)
        Me.Button22.TabIndex = 58
        Me.Button22.Text = "&Save Image"
        Me.Button22.UseVisualStyleBackColor = True
        '
        'lblLoadImg
        '
        Me.lblLoadImg.AutoSize = True
        Me.lblLoadImg.BackColor = System.Drawing.Color.Transparent
        Me.lblLoadImg.Location = New System.Drawing.Point(143, 326)
        Me.lblLoadImg.Name = "lblLoadImg"
        Me.lblLoadImg.Size = New System.Drawing.Size(86, 13)
        Me.lblLoadImg.TabIndex = 54
        Me.lblLoadImg.Text = "Loading Image..."
        '
        'PnlZedSalesLogin
        '
        Me.PnlZedSalesLogin.BackgroundImage = My.Resources.Resources.FormBG
        Me.PnlZedSalesLogin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlZedSalesLogin.Controls.Add(Me.txtZedSaleCode)
        Me.PnlZedSalesLogin.Controls.Add(Me.lblRdsCode)
        Me.PnlZedSalesLogin.Controls.Add(Me.BtZedZenbenorClose)
        Me.PnlZedSalesLogin.Controls.Add(Me.BtZedZenbenor)
        Me.PnlZedSalesLogin.Controls.Add(Me.txtZedSalesPWD)
        Me.PnlZedSalesLogin.Controls.Add(Me.lblZedSalesPWD)
        Me.PnlZedSalesLogin.Controls.Add(Me.txtZedSalesUerID)
        Me.PnlZedSalesLogin.Controls.Add(Me.PictureBox1)
        Me.PnlZedSalesLogin.Controls.Add(Me.Label30)
        Me.PnlZedSalesLogin.Location = New System.Drawing.Point(301, 165)
        Me.PnlZedSalesLogin.Name = "PnlZedSalesLogin"
        Me.PnlZedSalesLogin.Size = New System.Drawing.Size(276, 208)
        Me.PnlZedSalesLogin.TabIndex = 54
        Me.PnlZedSalesLogin.Tag = "http://webapi.sales-portal.example/api/User/"
        Me.PnlZedSalesLogin.Visible = False
        '
        'txtZedSaleCode
        '
        Me.txtZedSaleCode.BackColor = System.Drawing.Color.White
        Me.txtZedSaleCode.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZedSaleCode.Location = New System.Drawing.Point(138, 97)
        Me.txtZedSaleCode.Name = "txtZedSaleCode"
        Me.txtZedSaleCode.Size = New System.Drawing.Size(106, 21)
        Me.txtZedSaleCode.TabIndex = 72
        '
        'lblRdsCode
        '
        Me.lblRdsCode.AutoSize = True
        Me.lblRdsCode.BackColor = System.Drawing.Color.Transparent
        Me.lblRdsCode.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRdsCode.Location = New System.Drawing.Point(27, 101)
        Me.lblRdsCode.Name = "lblRdsCode"
        Me.lblRdsCode.Size = New System.Drawing.Size(111, 13)
        Me.lblRdsCode.TabIndex = 71
        Me.lblRdsCode.Text = "Zed Sales Code : "
        '
        'BtZedZenbenorClose
        '
        Me.BtZedZenbenorClose.Location = New System.Drawing.Point(251, 2)
        Me.BtZedZenbenorClose.Name = "BtZedZenbenorClose"
        Me.BtZedZenbenorClose.Size = New System.Drawing.Size(20, 23)
        Me.BtZedZenbenorClose.TabIndex = 70
        Me.BtZedZenbenorClose.Text = "X"
        Me.BtZedZenbenorClose.UseVisualStyleBackColor = True
        '
        'BtZedZenbenor
        '
        Me.BtZedZenbenor.Location = New System.Drawing.Point(26, 159)
        Me.BtZedZenbenor.Name = "BtZedZenbenor"
        Me.BtZedZenbenor.Size = New System.Drawing.Size(211, 32)
        Me.BtZedZenbenor.TabIndex = 69
        Me.BtZedZenbenor.Tag = "Sample Distributor"
        Me.BtZedZenbenor.Text = "&Submit"
        Me.BtZedZenbenor.UseVisualStyleBackColor = True
        '
        'txtZedSalesPWD
        '
        Me.txtZedSalesPWD.BackColor = System.Drawing.Color.White
        Me.txtZedSalesPWD.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZedSalesPWD.Location = New System.Drawing.Point(138, 123)
        Me.txtZedSalesPWD.Name = "txtZedSalesPWD"
        Me.txtZedSalesPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtZedSalesPWD.Size = New System.Drawing.Size(106, 21)
        Me.txtZedSalesPWD.TabIndex = 68
        '
        'lblZedSalesPWD
        '
        Me.lblZedSalesPWD.AutoSize = True
        Me.lblZedSalesPWD.BackColor = System.Drawing.Color.Transparent
        Me.lblZedSalesPWD.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZedSalesPWD.Location = New System.Drawing.Point(64, 127)
        Me.lblZedSalesPWD.Name = "lblZedSalesPWD"
        Me.lblZedSalesPWD.Size = New System.Drawing.Size(74, 13)
        Me.lblZedSalesPWD.TabIndex = 67
        Me.lblZedSalesPWD.Text = "Password : "
        '
        'txtZedSalesUerID
        '
        Me.txtZedSalesUerID.BackColor = System.Drawing.Color.White
        Me.txtZedSalesUerID.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZedSalesUerID.Location = New System.Drawing.Point(138, 71)
        Me.txtZedSalesUerID.Name = "txtZedSalesUerID"
        Me.txtZedSalesUerID.Size = New System.Drawing.Size(106, 21)
        Me.txtZedSalesUerID.TabIndex = 66
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = My.Resources.Resources.registerzedsales
        Me.PictureBox1.Location = New System.Drawing.Point(49, 17)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(188, 45)
        Me.PictureBox1.TabIndex = 65
        Me.PictureBox1.TabStop = False
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.BackColor = System.Drawing.Color.Transparent
        Me.Label30.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(13, 75)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(125, 13)
        Me.Label30.TabIndex = 30
        Me.Label30.Text = "Zed Sales User ID : "
        '
        'PnlVoucherTypeUpdate
        '
        Me.PnlVoucherTypeUpdate.BackgroundImage = My.Resources.Resources.FormBG
        Me.PnlVoucherTypeUpdate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlVoucherTypeUpdate.Controls.Add(Me.lblVoucherTypeString)
        Me.PnlVoucherTypeUpdate.Controls.Add(Me.LvVoucherTypeList)
        Me.PnlVoucherTypeUpdate.Controls.Add(Me.Label43)
        Me.PnlVoucherTypeUpdate.Controls.Add(Me.Button26)
        Me.PnlVoucherTypeUpdate.Controls.Add(Me.Label32)
        Me.PnlVoucherTypeUpdate.Controls.Add(Me.cmbSaleType)
        Me.PnlVoucherTypeUpdate.Controls.Add(Me.lvVoucherType)
        Me.PnlVoucherTypeUpdate.Controls.Add(Me.Label33)
        Me.PnlVoucherTypeUpdate.Controls.Add(Me.btUpdateVtype)
        Me.PnlVoucherTypeUpdate.Location = New System.Drawing.Point(330, 136)
        Me.PnlVoucherTypeUpdate.Name = "PnlVoucherTypeUpdate"
        Me.PnlVoucherTypeUpdate.Size = New System.Drawing.Size(476, 302)
        Me.PnlVoucherTypeUpdate.TabIndex = 56
        Me.PnlVoucherTypeUpdate.Tag = "https://qa.sales-portal.example/salesapi/api/User/"
        Me.PnlVoucherTypeUpdate.Visible = False
        '
        'lblVoucherTypeString
        '
        Me.lblVoucherTypeString.AutoSize = True
        Me.lblVoucherTypeString.Location = New System.Drawing.Point(4, 4)
        Me.lblVoucherTypeString.Name = "lblVoucherTypeString"
        Me.lblVoucherTypeString.Size = New System.Drawing.Size(108, 13)
        Me.lblVoucherTypeString.TabIndex = 78
        Me.lblVoucherTypeString.Text = "lblVoucherTypeString"
        Me.lblVoucherTypeString.Visible = False
        '
        'LvVoucherTypeList
        '
        Me.LvVoucherTypeList.Location = New System.Drawing.Point(7, 200)
        Me.LvVoucherTypeList.Name = "LvVoucherTypeList"
        Me.LvVoucherTypeList.Size = New System.Drawing.Size(460, 89)
        Me.LvVoucherTypeList.TabIndex = 77
        Me.LvVoucherTypeList.UseCompatibleStateImageBehavior = False
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(9, 182)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(216, 13)
        Me.Label43.TabIndex = 76
        Me.Label43.Text = "Existing Mapped Voucher Type List : "
        '
        'Button26
        '
        Me.Button26.Location = New System.Drawing.Point(452, 3)
        Me.Button26.Name = "Button26"
        Me.Button26.Size = New System.Drawing.Size(20, 23)
        Me.Button26.TabIndex = 74
        Me.Button26.Text = "X"
        Me.Button26.UseVisualStyleBackColor = True
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(10, 154)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(76, 13)
        Me.Label32.TabIndex = 73
        Me.Label32.Text = "Sale Type : "
        '
        'cmbSaleType
        '
        Me.cmbSaleType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSaleType.FormattingEnabled = True
        Me.cmbSaleType.ItemHeight = 13
        Me.cmbSaleType.Items.AddRange(New Object() {"Sale", "SaleReturn"})
        Me.cmbSaleType.Location = New System.Drawing.Point(90, 152)
        Me.cmbSaleType.Name = "cmbSaleType"
        Me.cmbSaleType.Size = New System.Drawing.Size(92, 21)
        Me.cmbSaleType.TabIndex = 72
        '
        'lvVoucherType
        '
        Me.lvVoucherType.FormattingEnabled = True
        Me.lvVoucherType.Location = New System.Drawing.Point(6, 72)
        Me.lvVoucherType.Name = "lvVoucherType"
        Me.lvVoucherType.Size = New System.Drawing.Size(461, 69)
        Me.lvVoucherType.TabIndex = 71
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.BackColor = System.Drawing.Color.Transparent
        Me.Label33.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(7, 51)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(266, 13)
        Me.Label33.TabIndex = 70
        Me.Label33.Text = "Voucher type to be mapped  with Zed Sales :"
        '
        'btUpdateVtype
        '
        Me.btUpdateVtype.Location = New System.Drawing.Point(192, 149)
        Me.btUpdateVtype.Name = "btUpdateVtype"
        Me.btUpdateVtype.Size = New System.Drawing.Size(100, 27)
        Me.btUpdateVtype.TabIndex = 69
        Me.btUpdateVtype.Tag = "Sample Distributor"
        Me.btUpdateVtype.Text = "&Update"
        Me.btUpdateVtype.UseVisualStyleBackColor = True
        '
        'PnlZedReport
        '
        Me.PnlZedReport.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlZedReport.Controls.Add(Me.gvZedItemDetail)
        Me.PnlZedReport.Controls.Add(Me.Panel11)
        Me.PnlZedReport.Location = New System.Drawing.Point(58, 112)
        Me.PnlZedReport.Name = "PnlZedReport"
        Me.PnlZedReport.Size = New System.Drawing.Size(763, 409)
        Me.PnlZedReport.TabIndex = 57
        Me.PnlZedReport.Visible = False
        '
        'gvZedItemDetail
        '
        Me.gvZedItemDetail.AutoSize = True
        Me.gvZedItemDetail.CheckedImage = CType(resources.GetObject("gvZedItemDetail.CheckedImage"), System.Drawing.Bitmap)
        Me.gvZedItemDetail.Cols = 5
        Me.gvZedItemDetail.DefaultFont = New System.Drawing.Font("Verdana", 8.25!)
        Me.gvZedItemDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvZedItemDetail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvZedItemDetail.GridLiness = True
        Me.gvZedItemDetail.Location = New System.Drawing.Point(0, 85)
        Me.gvZedItemDetail.Name = "gvZedItemDetail"
        Me.gvZedItemDetail.Size = New System.Drawing.Size(761, 322)
        Me.gvZedItemDetail.TabIndex = 73
        Me.gvZedItemDetail.UncheckedImage = CType(resources.GetObject("gvZedItemDetail.UncheckedImage"), System.Drawing.Bitmap)
        '
        'Panel11
        '
        Me.Panel11.Controls.Add(Me.Button19)
        Me.Panel11.Controls.Add(Me.btExportPendingIMEi)
        Me.Panel11.Controls.Add(Me.Button31)
        Me.Panel11.Controls.Add(Me.Button29)
        Me.Panel11.Controls.Add(Me.Label39)
        Me.Panel11.Controls.Add(Me.Button28)
        Me.Panel11.Controls.Add(Me.txtImeiNosVerify)
        Me.Panel11.Controls.Add(Me.Button27)
        Me.Panel11.Controls.Add(Me.btZedSearch)
        Me.Panel11.Controls.Add(Me.Label38)
        Me.Panel11.Controls.Add(Me.txtZedInvoiceNo)
        Me.Panel11.Controls.Add(Me.Label37)
        Me.Panel11.Controls.Add(Me.dtZedToDate)
        Me.Panel11.Controls.Add(Me.Label36)
        Me.Panel11.Controls.Add(Me.dtZedFromDate)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel11.Location = New System.Drawing.Point(0, 0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(761, 85)
        Me.Panel11.TabIndex = 74
        '
        'Button19
        '
        Me.Button19.Location = New System.Drawing.Point(507, 55)
        Me.Button19.Name = "Button19"
        Me.Button19.Size = New System.Drawing.Size(105, 23)
        Me.Button19.TabIndex = 87
        Me.Button19.Text = "API Key List"
        Me.Button19.UseVisualStyleBackColor = True
        '
        'btExportPendingIMEi
        '
        Me.btExportPendingIMEi.Location = New System.Drawing.Point(615, 32)
        Me.btExportPendingIMEi.Name = "btExportPendingIMEi"
        Me.btExportPendingIMEi.Size = New System.Drawing.Size(133, 23)
        Me.btExportPendingIMEi.TabIndex = 86
        Me.btExportPendingIMEi.Tag = "N"
        Me.btExportPendingIMEi.Text = "Export To Excel"
        Me.btExportPendingIMEi.UseVisualStyleBackColor = True
        '
        'Button31
        '
        Me.Button31.Location = New System.Drawing.Point(615, 55)
        Me.Button31.Name = "Button31"
        Me.Button31.Size = New System.Drawing.Size(133, 23)
        Me.Button31.TabIndex = 85
        Me.Button31.Tag = "N"
        Me.Button31.Text = "View Pending IMEI"
        Me.Button31.UseVisualStyleBackColor = True
        Me.Button31.Visible = False
        '
        'Button29
        '
        Me.Button29.Location = New System.Drawing.Point(649, 4)
        Me.Button29.Name = "Button29"
        Me.Button29.Size = New System.Drawing.Size(67, 23)
        Me.Button29.TabIndex = 84
        Me.Button29.Text = "Maximize"
        Me.Button29.UseVisualStyleBackColor = True
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.BackColor = System.Drawing.Color.Transparent
        Me.Label39.Location = New System.Drawing.Point(266, 10)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(204, 13)
        Me.Label39.TabIndex = 83
        Me.Label39.Text = "Enter IMEI For Check Status in Zed Sales"
        '
        'Button28
        '
        Me.Button28.Location = New System.Drawing.Point(410, 55)
        Me.Button28.Name = "Button28"
        Me.Button28.Size = New System.Drawing.Size(95, 23)
        Me.Button28.TabIndex = 82
        Me.Button28.Text = "Check IMEIs"
        Me.Button28.UseVisualStyleBackColor = True
        '
        'txtImeiNosVerify
        '
        Me.txtImeiNosVerify.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtImeiNosVerify.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtImeiNosVerify.Location = New System.Drawing.Point(269, 30)
        Me.txtImeiNosVerify.Multiline = True
        Me.txtImeiNosVerify.Name = "txtImeiNosVerify"
        Me.txtImeiNosVerify.Size = New System.Drawing.Size(138, 48)
        Me.txtImeiNosVerify.TabIndex = 81
        '
        'Button27
        '
        Me.Button27.Location = New System.Drawing.Point(722, 3)
        Me.Button27.Name = "Button27"
        Me.Button27.Size = New System.Drawing.Size(24, 23)
        Me.Button27.TabIndex = 80
        Me.Button27.Text = "X"
        Me.Button27.UseVisualStyleBackColor = True
        '
        'btZedSearch
        '
        Me.btZedSearch.Location = New System.Drawing.Point(190, 55)
        Me.btZedSearch.Name = "btZedSearch"
        Me.btZedSearch.Size = New System.Drawing.Size(69, 23)
        Me.btZedSearch.TabIndex = 79
        Me.btZedSearch.Text = "Search"
        Me.btZedSearch.UseVisualStyleBackColor = True
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.BackColor = System.Drawing.Color.Transparent
        Me.Label38.Location = New System.Drawing.Point(2, 60)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(62, 13)
        Me.Label38.TabIndex = 78
        Me.Label38.Text = "Invoice No."
        '
        'txtZedInvoiceNo
        '
        Me.txtZedInvoiceNo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZedInvoiceNo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZedInvoiceNo.Location = New System.Drawing.Point(70, 57)
        Me.txtZedInvoiceNo.Name = "txtZedInvoiceNo"
        Me.txtZedInvoiceNo.Size = New System.Drawing.Size(110, 21)
        Me.txtZedInvoiceNo.TabIndex = 77
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.BackColor = System.Drawing.Color.Transparent
        Me.Label37.Location = New System.Drawing.Point(14, 35)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(55, 13)
        Me.Label37.TabIndex = 76
        Me.Label37.Text = "To Date : "
        '
        'dtZedToDate
        '
        Me.dtZedToDate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtZedToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtZedToDate.Location = New System.Drawing.Point(70, 31)
        Me.dtZedToDate.Name = "dtZedToDate"
        Me.dtZedToDate.Size = New System.Drawing.Size(111, 21)
        Me.dtZedToDate.TabIndex = 75
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.BackColor = System.Drawing.Color.Transparent
        Me.Label36.Location = New System.Drawing.Point(4, 8)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(65, 13)
        Me.Label36.TabIndex = 74
        Me.Label36.Text = "From Date : "
        '
        'dtZedFromDate
        '
        Me.dtZedFromDate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtZedFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtZedFromDate.Location = New System.Drawing.Point(70, 4)
        Me.dtZedFromDate.Name = "dtZedFromDate"
        Me.dtZedFromDate.Size = New System.Drawing.Size(111, 21)
        Me.dtZedFromDate.TabIndex = 73
        '
        'pnlAccountStatement
        '
        Me.pnlAccountStatement.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlAccountStatement.Controls.Add(Me.gvAccountStatement)
        Me.pnlAccountStatement.Controls.Add(Me.Panel16)
        Me.pnlAccountStatement.Location = New System.Drawing.Point(69, 103)
        Me.pnlAccountStatement.Name = "pnlAccountStatement"
        Me.pnlAccountStatement.Size = New System.Drawing.Size(763, 409)
        Me.pnlAccountStatement.TabIndex = 58
        Me.pnlAccountStatement.Visible = False
        '
        'gvAccountStatement
        '
        Me.gvAccountStatement.AutoSize = True
        Me.gvAccountStatement.CheckedImage = CType(resources.GetObject("gvAccountStatement.CheckedImage"), System.Drawing.Bitmap)
        Me.gvAccountStatement.Cols = 5
        Me.gvAccountStatement.DefaultFont = New System.Drawing.Font("Verdana", 8.25!)
        Me.gvAccountStatement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvAccountStatement.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvAccountStatement.GridLiness = True
        Me.gvAccountStatement.Location = New System.Drawing.Point(0, 71)
        Me.gvAccountStatement.Name = "gvAccountStatement"
        Me.gvAccountStatement.Size = New System.Drawing.Size(761, 336)
        Me.gvAccountStatement.TabIndex = 73
        Me.gvAccountStatement.UncheckedImage = CType(resources.GetObject("gvAccountStatement.UncheckedImage"), System.Drawing.Bitmap)
        '
        'Panel16
        '
        Me.Panel16.Controls.Add(Me.btExportStatementExcel)
        Me.Panel16.Controls.Add(Me.lblAccountStatement)
        Me.Panel16.Controls.Add(Me.Button24)
        Me.Panel16.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel16.Location = New System.Drawing.Point(0, 0)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(761, 71)
        Me.Panel16.TabIndex = 74
        '
        'btExportStatementExcel
        '
        Me.btExportStatementExcel.Dock = System.Windows.Forms.DockStyle.Right
        Me.btExportStatementExcel.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btExportStatementExcel.Location = New System.Drawing.Point(604, 0)
        Me.btExportStatementExcel.Name = "btExportStatementExcel"
        Me.btExportStatementExcel.Size = New System.Drawing.Size(113, 71)
        Me.btExportStatementExcel.TabIndex = 84
        Me.btExportStatementExcel.Text = "Export To Excel"
        Me.btExportStatementExcel.UseVisualStyleBackColor = True
        '
        'lblAccountStatement
        '
        Me.lblAccountStatement.AutoSize = True
        Me.lblAccountStatement.BackColor = System.Drawing.Color.Transparent
        Me.lblAccountStatement.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccountStatement.Location = New System.Drawing.Point(9, 9)
        Me.lblAccountStatement.Name = "lblAccountStatement"
        Me.lblAccountStatement.Size = New System.Drawing.Size(168, 17)
        Me.lblAccountStatement.TabIndex = 83
        Me.lblAccountStatement.Text = "Account Statement of "
        '
        'Button24
        '
        Me.Button24.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button24.Location = New System.Drawing.Point(717, 0)
        Me.Button24.Name = "Button24"
        Me.Button24.Size = New System.Drawing.Size(44, 71)
        Me.Button24.TabIndex = 80
        Me.Button24.Text = "X"
        Me.Button24.UseVisualStyleBackColor = True
        '
        'pnlSaleReport
        '
        Me.pnlSaleReport.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSaleReport.Controls.Add(Me.Button20)
        Me.pnlSaleReport.Controls.Add(Me.Button17)
        Me.pnlSaleReport.Controls.Add(Me.gvSaleReport)
        Me.pnlSaleReport.Controls.Add(Me.Label42)
        Me.pnlSaleReport.Location = New System.Drawing.Point(61, 116)
        Me.pnlSaleReport.Name = "pnlSaleReport"
        Me.pnlSaleReport.Size = New System.Drawing.Size(729, 337)
        Me.pnlSaleReport.TabIndex = 59
        Me.pnlSaleReport.Visible = False
        '
        'Button20
        '
        Me.Button20.Location = New System.Drawing.Point(29, 5)
        Me.Button20.Name = "Button20"
        Me.Button20.Size = New System.Drawing.Size(133, 23)
        Me.Button20.TabIndex = 87
        Me.Button20.Tag = "N"
        Me.Button20.Text = "Export To Excel"
        Me.Button20.UseVisualStyleBackColor = True
        '
        'Button17
        '
        Me.Button17.Location = New System.Drawing.Point(3, 5)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(24, 23)
        Me.Button17.TabIndex = 81
        Me.Button17.Text = "X"
        Me.Button17.UseVisualStyleBackColor = True
        '
        'gvSaleReport
        '
        Me.gvSaleReport.AutoSize = True
        Me.gvSaleReport.CheckedImage = CType(resources.GetObject("gvSaleReport.CheckedImage"), System.Drawing.Bitmap)
        Me.gvSaleReport.Cols = 5
        Me.gvSaleReport.DefaultFont = New System.Drawing.Font("Verdana", 8.25!)
        Me.gvSaleReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvSaleReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvSaleReport.GridLiness = True
        Me.gvSaleReport.Location = New System.Drawing.Point(0, 35)
        Me.gvSaleReport.Name = "gvSaleReport"
        Me.gvSaleReport.Size = New System.Drawing.Size(727, 300)
        Me.gvSaleReport.TabIndex = 74
        Me.gvSaleReport.UncheckedImage = CType(resources.GetObject("gvSaleReport.UncheckedImage"), System.Drawing.Bitmap)
        '
        'Label42
        '
        Me.Label42.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label42.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(0, 0)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(727, 35)
        Me.Label42.TabIndex = 0
        Me.Label42.Text = "Sale Report"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FrmTally
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 600)
        Me.Controls.Add(Me.pnlSalesInbox)
        Me.Controls.Add(Me.pnlSales)
        Me.Controls.Add(Me.PnlUpdateServer)
        Me.Controls.Add(Me.pnlImg)
        Me.Controls.Add(Me.pnlVoucherInbox)
        Me.Controls.Add(Me.PnlVoucherTypeUpdate)
        Me.Controls.Add(Me.pnlLedgerPeriod)
        Me.Controls.Add(Me.PnlZedSalesLogin)
        Me.Controls.Add(Me.pnlAccountStatement)
        Me.Controls.Add(Me.pnlVoucher)
        Me.Controls.Add(Me.pnlAlert)
        Me.Controls.Add(Me.PnlZedReport)
        Me.Controls.Add(Me.pnlSaleReport)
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
        Me.pnlLoading.ResumeLayout(False)
        Me.pnlLoading.PerformLayout()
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
        CType(Me.PicLogoZenbenor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlVoucher.ResumeLayout(False)
        Me.pnlVoucher.PerformLayout()
        Me.Panel18.ResumeLayout(False)
        Me.Panel18.PerformLayout()
        Me.Panel17.ResumeLayout(False)
        Me.Panel17.PerformLayout()
        Me.Panel15.ResumeLayout(False)
        Me.Panel15.PerformLayout()
        Me.pnlSales.ResumeLayout(False)
        Me.pnlSales.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.Panel13.ResumeLayout(False)
        Me.Panel13.PerformLayout()
        Me.Panel10.ResumeLayout(False)
        Me.Panel10.PerformLayout()
        Me.Panel14.ResumeLayout(False)
        Me.pnlSalesInbox.ResumeLayout(False)
        Me.Panel25.ResumeLayout(False)
        Me.Panel25.PerformLayout()
        Me.Panel24.ResumeLayout(False)
        Me.Panel24.PerformLayout()
        Me.Panel23.ResumeLayout(False)
        Me.Panel23.PerformLayout()
        Me.pnlAlert.ResumeLayout(False)
        Me.pnlAlert.PerformLayout()
        Me.pnlVoucherInbox.ResumeLayout(False)
        Me.pnlVoucherInbox.PerformLayout()
        Me.PnlRejectStatus.ResumeLayout(False)
        Me.PnlRejectStatus.PerformLayout()
        Me.Panel19.ResumeLayout(False)
        Me.PnlUpdateServer.ResumeLayout(False)
        Me.PnlUpdateServer.PerformLayout()
        Me.pnlLedgerPeriod.ResumeLayout(False)
        Me.pnlLedgerPeriod.PerformLayout()
        Me.pnlImg.ResumeLayout(False)
        Me.pnlImg.PerformLayout()
        Me.Panel21.ResumeLayout(False)
        Me.Panel21.PerformLayout()
        Me.Panel20.ResumeLayout(False)
        Me.pnlpicProof.ResumeLayout(False)
        CType(Me.picProof, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel22.ResumeLayout(False)
        Me.PnlZedSalesLogin.ResumeLayout(False)
        Me.PnlZedSalesLogin.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlVoucherTypeUpdate.ResumeLayout(False)
        Me.PnlVoucherTypeUpdate.PerformLayout()
        Me.PnlZedReport.ResumeLayout(False)
        Me.PnlZedReport.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.pnlAccountStatement.ResumeLayout(False)
        Me.pnlAccountStatement.PerformLayout()
        Me.Panel16.ResumeLayout(False)
        Me.Panel16.PerformLayout()
        Me.pnlSaleReport.ResumeLayout(False)
        Me.pnlSaleReport.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
