Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports Microsoft.VisualBasic
Imports System.Data.Odbc
Imports System.Drawing.Graphics
Imports System.Object


Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form

#Region "Form Initialize Component"

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmODBC))
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPwd = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtIpAdd = New System.Windows.Forms.TextBox
        Me.pnlBorder = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tbNotification = New System.Windows.Forms.TabPage
        Me.LvNotification = New System.Windows.Forms.ListView
        Me.tbSent = New System.Windows.Forms.TabPage
        Me.LvVoucherOutbox = New System.Windows.Forms.ListView
        Me.tbInbox = New System.Windows.Forms.TabPage
        Me.LvVoucherInbox = New System.Windows.Forms.ListView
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
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.btVerify = New System.Windows.Forms.Button
        Me.txtAccID = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblConnectionState = New System.Windows.Forms.Label
        Me.lblCmpName = New System.Windows.Forms.Label
        Me.cmbStatus = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.CmbCompany = New System.Windows.Forms.ComboBox
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.Button5 = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.pnlFooter = New System.Windows.Forms.Panel
        Me.Label15 = New System.Windows.Forms.Label
        Me.lblPublicToken = New System.Windows.Forms.Label
        Me.lblPwd = New System.Windows.Forms.Label
        Me.lblUid = New System.Windows.Forms.Label
        Me.lblDsnName = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.LvVoucherDetailSalesInbox = New FlexCell.Grid
        Me.pnlAlert = New System.Windows.Forms.Panel
        Me.lblCompanyName = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Button11 = New System.Windows.Forms.Button
        Me.Button10 = New System.Windows.Forms.Button
        Me.Button9 = New System.Windows.Forms.Button
        Me.lblAlertMessage = New System.Windows.Forms.Label
        Me.pnlBorder.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tbNotification.SuspendLayout()
        Me.tbSent.SuspendLayout()
        Me.tbInbox.SuspendLayout()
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
        Me.pnlAlert.SuspendLayout()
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
        Me.pnlBorder.Controls.Add(Me.Panel2)
        Me.pnlBorder.Controls.Add(Me.Panel1)
        Me.pnlBorder.Controls.Add(Me.pnlFooter)
        Me.pnlBorder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBorder.Location = New System.Drawing.Point(0, 0)
        Me.pnlBorder.Name = "pnlBorder"
        Me.pnlBorder.Size = New System.Drawing.Size(900, 600)
        Me.pnlBorder.TabIndex = 23
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TabControl1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 68)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel2.Size = New System.Drawing.Size(900, 492)
        Me.Panel2.TabIndex = 45
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tbNotification)
        Me.TabControl1.Controls.Add(Me.tbSent)
        Me.TabControl1.Controls.Add(Me.tbInbox)
        Me.TabControl1.Controls.Add(Me.tbMessage)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(5, 5)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Padding = New System.Drawing.Point(10, 3)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(890, 482)
        Me.TabControl1.TabIndex = 0
        '
        'tbNotification
        '
        Me.tbNotification.Controls.Add(Me.LvNotification)
        Me.tbNotification.Location = New System.Drawing.Point(4, 22)
        Me.tbNotification.Name = "tbNotification"
        Me.tbNotification.Size = New System.Drawing.Size(882, 456)
        Me.tbNotification.TabIndex = 6
        Me.tbNotification.Text = "Notification and Request"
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
        Me.LvNotification.Size = New System.Drawing.Size(882, 456)
        Me.LvNotification.TabIndex = 42
        Me.LvNotification.UseCompatibleStateImageBehavior = False
        '
        'tbSent
        '
        Me.tbSent.Controls.Add(Me.LvVoucherOutbox)
        Me.tbSent.Location = New System.Drawing.Point(4, 22)
        Me.tbSent.Name = "tbSent"
        Me.tbSent.Size = New System.Drawing.Size(882, 456)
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
        Me.LvVoucherOutbox.Size = New System.Drawing.Size(882, 456)
        Me.LvVoucherOutbox.TabIndex = 34
        Me.LvVoucherOutbox.UseCompatibleStateImageBehavior = False
        '
        'tbInbox
        '
        Me.tbInbox.Controls.Add(Me.LvVoucherInbox)
        Me.tbInbox.Location = New System.Drawing.Point(4, 22)
        Me.tbInbox.Name = "tbInbox"
        Me.tbInbox.Size = New System.Drawing.Size(882, 456)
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
        Me.LvVoucherInbox.Size = New System.Drawing.Size(882, 456)
        Me.LvVoucherInbox.TabIndex = 40
        Me.LvVoucherInbox.UseCompatibleStateImageBehavior = False
        '
        'tbMessage
        '
        Me.tbMessage.Controls.Add(Me.pnlInboxMessage)
        Me.tbMessage.Controls.Add(Me.pnlSendMessage)
        Me.tbMessage.Controls.Add(Me.pnlFriendList)
        Me.tbMessage.Location = New System.Drawing.Point(4, 22)
        Me.tbMessage.Name = "tbMessage"
        Me.tbMessage.Size = New System.Drawing.Size(882, 456)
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
        Me.pnlInboxMessage.Size = New System.Drawing.Size(601, 386)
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
        Me.txtInboxMessage.Size = New System.Drawing.Size(571, 328)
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
        Me.pnlSendMessage.Location = New System.Drawing.Point(281, 386)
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
        Me.pnlFriendList.Size = New System.Drawing.Size(281, 456)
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
        Me.LvFriendListMessage.Size = New System.Drawing.Size(271, 446)
        Me.LvFriendListMessage.TabIndex = 1
        Me.LvFriendListMessage.UseCompatibleStateImageBehavior = False
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.CmbCompany)
        Me.Panel1.Controls.Add(Me.txtPort)
        Me.Panel1.Controls.Add(Me.Button5)
        Me.Panel1.Controls.Add(Me.GroupBox3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel1.Size = New System.Drawing.Size(900, 68)
        Me.Panel1.TabIndex = 44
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
        Me.GroupBox2.Size = New System.Drawing.Size(402, 58)
        Me.GroupBox2.TabIndex = 58
        Me.GroupBox2.TabStop = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(7, 7)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(156, 13)
        Me.Label8.TabIndex = 58
        Me.Label8.Text = "Invite a Company or User"
        '
        'btVerify
        '
        Me.btVerify.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btVerify.Location = New System.Drawing.Point(165, 28)
        Me.btVerify.Name = "btVerify"
        Me.btVerify.Size = New System.Drawing.Size(50, 22)
        Me.btVerify.TabIndex = 57
        Me.btVerify.Text = "Invite"
        Me.btVerify.UseVisualStyleBackColor = True
        '
        'txtAccID
        '
        Me.txtAccID.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAccID.ForeColor = System.Drawing.Color.LightGray
        Me.txtAccID.Location = New System.Drawing.Point(9, 29)
        Me.txtAccID.Name = "txtAccID"
        Me.txtAccID.Size = New System.Drawing.Size(154, 21)
        Me.txtAccID.TabIndex = 56
        Me.txtAccID.Text = "ElmeTroID or MobileNo"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.lblConnectionState)
        Me.GroupBox1.Controls.Add(Me.lblCmpName)
        Me.GroupBox1.Controls.Add(Me.cmbStatus)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(5, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(358, 58)
        Me.GroupBox1.TabIndex = 57
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Connection to ElmeTro network server"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(317, 15)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(34, 13)
        Me.Label7.TabIndex = 58
        Me.Label7.Text = "I am"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblConnectionState
        '
        Me.lblConnectionState.AutoSize = True
        Me.lblConnectionState.Location = New System.Drawing.Point(8, 38)
        Me.lblConnectionState.Name = "lblConnectionState"
        Me.lblConnectionState.Size = New System.Drawing.Size(199, 13)
        Me.lblConnectionState.TabIndex = 57
        Me.lblConnectionState.Text = "Connection Status : Not Available"
        Me.lblConnectionState.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCmpName
        '
        Me.lblCmpName.AutoSize = True
        Me.lblCmpName.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCmpName.Location = New System.Drawing.Point(7, 20)
        Me.lblCmpName.Name = "lblCmpName"
        Me.lblCmpName.Size = New System.Drawing.Size(108, 13)
        Me.lblCmpName.TabIndex = 56
        Me.lblCmpName.Text = "Company Name"
        '
        'cmbStatus
        '
        Me.cmbStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStatus.FormattingEnabled = True
        Me.cmbStatus.Items.AddRange(New Object() {"Online", "Offline"})
        Me.cmbStatus.Location = New System.Drawing.Point(242, 31)
        Me.cmbStatus.Name = "cmbStatus"
        Me.cmbStatus.Size = New System.Drawing.Size(106, 21)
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
        'CmbCompany
        '
        Me.CmbCompany.FormattingEnabled = True
        Me.CmbCompany.Location = New System.Drawing.Point(13, 27)
        Me.CmbCompany.Name = "CmbCompany"
        Me.CmbCompany.Size = New System.Drawing.Size(159, 21)
        Me.CmbCompany.TabIndex = 46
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
        Me.GroupBox3.Controls.Add(Me.txtUserID)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupBox3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(765, 5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(130, 58)
        Me.GroupBox3.TabIndex = 59
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "My ElmeTro ID"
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
        Me.pnlFooter.Controls.Add(Me.lblPublicToken)
        Me.pnlFooter.Controls.Add(Me.lblPwd)
        Me.pnlFooter.Controls.Add(Me.lblUid)
        Me.pnlFooter.Controls.Add(Me.lblDsnName)
        Me.pnlFooter.Controls.Add(Me.Label4)
        Me.pnlFooter.Controls.Add(Me.Label11)
        Me.pnlFooter.Controls.Add(Me.Label2)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(0, 560)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(900, 40)
        Me.pnlFooter.TabIndex = 46
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Verdana", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(10, 23)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(202, 12)
        Me.Label15.TabIndex = 63
        Me.Label15.Text = "ElmeTro Version 4.1 - For ODBC"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPublicToken
        '
        Me.lblPublicToken.AutoSize = True
        Me.lblPublicToken.Location = New System.Drawing.Point(321, 8)
        Me.lblPublicToken.Name = "lblPublicToken"
        Me.lblPublicToken.Size = New System.Drawing.Size(45, 13)
        Me.lblPublicToken.TabIndex = 62
        Me.lblPublicToken.Text = "Label12"
        Me.lblPublicToken.Visible = False
        '
        'lblPwd
        '
        Me.lblPwd.AutoSize = True
        Me.lblPwd.Location = New System.Drawing.Point(244, 8)
        Me.lblPwd.Name = "lblPwd"
        Me.lblPwd.Size = New System.Drawing.Size(45, 13)
        Me.lblPwd.TabIndex = 61
        Me.lblPwd.Text = "Label10"
        Me.lblPwd.Visible = False
        '
        'lblUid
        '
        Me.lblUid.AutoSize = True
        Me.lblUid.Location = New System.Drawing.Point(172, 8)
        Me.lblUid.Name = "lblUid"
        Me.lblUid.Size = New System.Drawing.Size(39, 13)
        Me.lblUid.TabIndex = 60
        Me.lblUid.Text = "Label9"
        Me.lblUid.Visible = False
        '
        'lblDsnName
        '
        Me.lblDsnName.AutoSize = True
        Me.lblDsnName.Location = New System.Drawing.Point(106, 7)
        Me.lblDsnName.Name = "lblDsnName"
        Me.lblDsnName.Size = New System.Drawing.Size(39, 13)
        Me.lblDsnName.TabIndex = 59
        Me.lblDsnName.Text = "Label6"
        Me.lblDsnName.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(428, 7)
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
        Me.Label11.Location = New System.Drawing.Point(769, 7)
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
        Me.Label2.Location = New System.Drawing.Point(8, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 13)
        Me.Label2.TabIndex = 56
        Me.Label2.Text = "Status"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LvVoucherDetailSalesInbox
        '
        Me.LvVoucherDetailSalesInbox.AutoRedraw = False
        Me.LvVoucherDetailSalesInbox.CheckedImage = CType(resources.GetObject("LvVoucherDetailSalesInbox.CheckedImage"), System.Drawing.Bitmap)
        Me.LvVoucherDetailSalesInbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LvVoucherDetailSalesInbox.Location = New System.Drawing.Point(8, 66)
        Me.LvVoucherDetailSalesInbox.MultiSelect = False
        Me.LvVoucherDetailSalesInbox.Name = "LvVoucherDetailSalesInbox"
        Me.LvVoucherDetailSalesInbox.Size = New System.Drawing.Size(617, 250)
        Me.LvVoucherDetailSalesInbox.TabIndex = 32
        Me.LvVoucherDetailSalesInbox.UncheckedImage = CType(resources.GetObject("LvVoucherDetailSalesInbox.UncheckedImage"), System.Drawing.Bitmap)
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
        Me.pnlAlert.Location = New System.Drawing.Point(225, 212)
        Me.pnlAlert.Name = "pnlAlert"
        Me.pnlAlert.Size = New System.Drawing.Size(451, 177)
        Me.pnlAlert.TabIndex = 49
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
        Me.Label14.Text = "Please ensure that partyname should match exactly with " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ledgername in compan" & _
            "y." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Would you like to add ?"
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
        'FrmODBC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 600)
        Me.Controls.Add(Me.pnlAlert)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.pnlBorder)
        Me.Controls.Add(Me.txtIpAdd)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtPwd)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FrmODBC"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "ElmeTro"
        Me.pnlBorder.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.tbNotification.ResumeLayout(False)
        Me.tbSent.ResumeLayout(False)
        Me.tbInbox.ResumeLayout(False)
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
        Me.pnlAlert.ResumeLayout(False)
        Me.pnlAlert.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
