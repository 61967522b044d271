<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RsCompany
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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RsCompany))
        Me.Label13 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.grpConfigure = New System.Windows.Forms.GroupBox()
        Me.pnlConfig = New System.Windows.Forms.Panel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.txtFilePath = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.CmbSoftware = New System.Windows.Forms.ComboBox()
        Me.pnlChkID = New System.Windows.Forms.Panel()
        Me.txtChkID = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.btChkIDOK = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.PnlBusy = New System.Windows.Forms.Panel()
        Me.txtServerPwdBusy = New System.Windows.Forms.TextBox()
        Me.lblSqlServerPass = New System.Windows.Forms.Label()
        Me.txtServerUserBusy = New System.Windows.Forms.TextBox()
        Me.lblSQLServerUser = New System.Windows.Forms.Label()
        Me.txtServerIpBusy = New System.Windows.Forms.TextBox()
        Me.lblSQLServerName = New System.Windows.Forms.Label()
        Me.CmbDataType = New System.Windows.Forms.ComboBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtBusyDataPath = New System.Windows.Forms.TextBox()
        Me.lblAccessDataPath = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.cmbBusyVersion = New System.Windows.Forms.ComboBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtBusyAppPath = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.BtLoadCompany = New System.Windows.Forms.Button()
        Me.cmbISDCode = New System.Windows.Forms.ComboBox()
        Me.pnlUrl = New System.Windows.Forms.Panel()
        Me.cmbMethod = New System.Windows.Forms.ComboBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtUrl = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.pnlTally = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxtIp = New System.Windows.Forms.TextBox()
        Me.pnlOdbc = New System.Windows.Forms.Panel()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.txtDSNPwd = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtDsnUID = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtDsnName = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TxtSTN = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkCustomAccID = New System.Windows.Forms.CheckBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.txtActvCode = New System.Windows.Forms.TextBox()
        Me.ChkShare = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TxtWebsite = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TxtEmail = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TxtContactTo = New System.Windows.Forms.TextBox()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.BtnSubmit = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtTinNo = New System.Windows.Forms.TextBox()
        Me.TxtPanNo = New System.Windows.Forms.TextBox()
        Me.TxtMobileNo = New System.Windows.Forms.TextBox()
        Me.TxtPhNo = New System.Windows.Forms.TextBox()
        Me.TxtName = New System.Windows.Forms.ComboBox()
        Me.TxtAddress = New System.Windows.Forms.TextBox()
        Me.CmbCity = New System.Windows.Forms.ComboBox()
        Me.CmbState = New System.Windows.Forms.ComboBox()
        Me.CmbCountry = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtBooksFrom = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.grpConfigure.SuspendLayout()
        Me.pnlConfig.SuspendLayout()
        Me.pnlChkID.SuspendLayout()
        Me.PnlBusy.SuspendLayout()
        Me.pnlUrl.SuspendLayout()
        Me.pnlTally.SuspendLayout()
        Me.pnlOdbc.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(509, 10)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(272, 13)
        Me.Label13.TabIndex = 39
        Me.Label13.Text = "All fields are mandatory with asterisk (*) sign."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.grpConfigure)
        Me.GroupBox1.Controls.Add(Me.pnlChkID)
        Me.GroupBox1.Controls.Add(Me.PnlBusy)
        Me.GroupBox1.Controls.Add(Me.BtLoadCompany)
        Me.GroupBox1.Controls.Add(Me.cmbISDCode)
        Me.GroupBox1.Controls.Add(Me.pnlUrl)
        Me.GroupBox1.Controls.Add(Me.pnlTally)
        Me.GroupBox1.Controls.Add(Me.pnlOdbc)
        Me.GroupBox1.Controls.Add(Me.TxtSTN)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.ChkShare)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.TxtWebsite)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.TxtEmail)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.TxtContactTo)
        Me.GroupBox1.Controls.Add(Me.BtnCancel)
        Me.GroupBox1.Controls.Add(Me.BtnSubmit)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.TxtTinNo)
        Me.GroupBox1.Controls.Add(Me.TxtPanNo)
        Me.GroupBox1.Controls.Add(Me.TxtMobileNo)
        Me.GroupBox1.Controls.Add(Me.TxtPhNo)
        Me.GroupBox1.Controls.Add(Me.TxtName)
        Me.GroupBox1.Controls.Add(Me.TxtAddress)
        Me.GroupBox1.Controls.Add(Me.CmbCity)
        Me.GroupBox1.Controls.Add(Me.CmbState)
        Me.GroupBox1.Controls.Add(Me.CmbCountry)
        Me.GroupBox1.Controls.Add(Me.Label25)
        Me.GroupBox1.Controls.Add(Me.txtBooksFrom)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(10, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(787, 485)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Company Information"
        '
        'grpConfigure
        '
        Me.grpConfigure.Controls.Add(Me.pnlConfig)
        Me.grpConfigure.Controls.Add(Me.Button5)
        Me.grpConfigure.Controls.Add(Me.Label11)
        Me.grpConfigure.Controls.Add(Me.CmbSoftware)
        Me.grpConfigure.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpConfigure.Location = New System.Drawing.Point(3, 17)
        Me.grpConfigure.Name = "grpConfigure"
        Me.grpConfigure.Size = New System.Drawing.Size(781, 389)
        Me.grpConfigure.TabIndex = 61
        Me.grpConfigure.TabStop = False
        '
        'pnlConfig
        '
        Me.pnlConfig.Controls.Add(Me.Label20)
        Me.pnlConfig.Controls.Add(Me.CheckBox1)
        Me.pnlConfig.Controls.Add(Me.Button2)
        Me.pnlConfig.Controls.Add(Me.txtFilePath)
        Me.pnlConfig.Controls.Add(Me.Button3)
        Me.pnlConfig.Controls.Add(Me.Label18)
        Me.pnlConfig.Location = New System.Drawing.Point(1, 64)
        Me.pnlConfig.Name = "pnlConfig"
        Me.pnlConfig.Size = New System.Drawing.Size(777, 285)
        Me.pnlConfig.TabIndex = 51
        Me.pnlConfig.Visible = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(12, 69)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(295, 26)
        Me.Label20.TabIndex = 17
        Me.Label20.Text = "* For Network PC, Use IP address for folder path. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(eg. : \\192.168.0." & _
            "1\your Tally folder )"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(15, 128)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(303, 17)
        Me.CheckBox1.TabIndex = 30
        Me.CheckBox1.Text = "If Tally path is already configured, Skip this step"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(15, 154)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(72, 23)
        Me.Button2.TabIndex = 31
        Me.Button2.Text = "Submit"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'txtFilePath
        '
        Me.txtFilePath.Location = New System.Drawing.Point(15, 42)
        Me.txtFilePath.Name = "txtFilePath"
        Me.txtFilePath.Size = New System.Drawing.Size(252, 21)
        Me.txtFilePath.TabIndex = 28
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(273, 42)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(28, 23)
        Me.Button3.TabIndex = 29
        Me.Button3.Text = "..."
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Verdana", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(12, 18)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(474, 13)
        Me.Label18.TabIndex = 11
        Me.Label18.Text = "Choose Tally Application folder path (Please ensure that Tally is closed)"
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(747, 21)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(29, 23)
        Me.Button5.TabIndex = 52
        Me.Button5.Text = "X"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(3, 29)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(149, 13)
        Me.Label11.TabIndex = 50
        Me.Label11.Text = "Accounting Software*"
        '
        'CmbSoftware
        '
        Me.CmbSoftware.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSoftware.FormattingEnabled = True
        Me.CmbSoftware.Items.AddRange(New Object() {"Tally Solutions", "Busy", "ODBC", "URL / HTTP Post"})
        Me.CmbSoftware.Location = New System.Drawing.Point(165, 26)
        Me.CmbSoftware.Name = "CmbSoftware"
        Me.CmbSoftware.Size = New System.Drawing.Size(227, 21)
        Me.CmbSoftware.TabIndex = 27
        '
        'pnlChkID
        '
        Me.pnlChkID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlChkID.Controls.Add(Me.txtChkID)
        Me.pnlChkID.Controls.Add(Me.Label31)
        Me.pnlChkID.Controls.Add(Me.Label29)
        Me.pnlChkID.Controls.Add(Me.Button9)
        Me.pnlChkID.Controls.Add(Me.btChkIDOK)
        Me.pnlChkID.Controls.Add(Me.Button7)
        Me.pnlChkID.Location = New System.Drawing.Point(289, 203)
        Me.pnlChkID.Name = "pnlChkID"
        Me.pnlChkID.Padding = New System.Windows.Forms.Padding(3)
        Me.pnlChkID.Size = New System.Drawing.Size(253, 146)
        Me.pnlChkID.TabIndex = 71
        Me.pnlChkID.Visible = False
        '
        'txtChkID
        '
        Me.txtChkID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtChkID.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtChkID.ForeColor = System.Drawing.Color.Red
        Me.txtChkID.Location = New System.Drawing.Point(28, 26)
        Me.txtChkID.Name = "txtChkID"
        Me.txtChkID.Size = New System.Drawing.Size(220, 27)
        Me.txtChkID.TabIndex = 24
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label31.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(3, 26)
        Me.Label31.Name = "Label31"
        Me.Label31.Padding = New System.Windows.Forms.Padding(5)
        Me.Label31.Size = New System.Drawing.Size(25, 23)
        Me.Label31.TabIndex = 59
        Me.Label31.Text = "*"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label29.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(3, 3)
        Me.Label29.Name = "Label29"
        Me.Label29.Padding = New System.Windows.Forms.Padding(5)
        Me.Label29.Size = New System.Drawing.Size(146, 23)
        Me.Label29.TabIndex = 58
        Me.Label29.Text = "Enter ID For Search"
        '
        'Button9
        '
        Me.Button9.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Button9.Location = New System.Drawing.Point(3, 58)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(245, 28)
        Me.Button9.TabIndex = 55
        Me.Button9.Text = "Check Availability"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'btChkIDOK
        '
        Me.btChkIDOK.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btChkIDOK.Enabled = False
        Me.btChkIDOK.Location = New System.Drawing.Point(3, 86)
        Me.btChkIDOK.Name = "btChkIDOK"
        Me.btChkIDOK.Size = New System.Drawing.Size(245, 28)
        Me.btChkIDOK.TabIndex = 54
        Me.btChkIDOK.Text = "OK"
        Me.btChkIDOK.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Button7.Location = New System.Drawing.Point(3, 114)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(245, 27)
        Me.Button7.TabIndex = 53
        Me.Button7.Text = "Cancel"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'PnlBusy
        '
        Me.PnlBusy.Controls.Add(Me.txtServerPwdBusy)
        Me.PnlBusy.Controls.Add(Me.lblSqlServerPass)
        Me.PnlBusy.Controls.Add(Me.txtServerUserBusy)
        Me.PnlBusy.Controls.Add(Me.lblSQLServerUser)
        Me.PnlBusy.Controls.Add(Me.txtServerIpBusy)
        Me.PnlBusy.Controls.Add(Me.lblSQLServerName)
        Me.PnlBusy.Controls.Add(Me.CmbDataType)
        Me.PnlBusy.Controls.Add(Me.Label30)
        Me.PnlBusy.Controls.Add(Me.txtBusyDataPath)
        Me.PnlBusy.Controls.Add(Me.lblAccessDataPath)
        Me.PnlBusy.Controls.Add(Me.Label28)
        Me.PnlBusy.Controls.Add(Me.cmbBusyVersion)
        Me.PnlBusy.Controls.Add(Me.Label19)
        Me.PnlBusy.Controls.Add(Me.txtBusyAppPath)
        Me.PnlBusy.Controls.Add(Me.Label27)
        Me.PnlBusy.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlBusy.Location = New System.Drawing.Point(3, 406)
        Me.PnlBusy.Name = "PnlBusy"
        Me.PnlBusy.Size = New System.Drawing.Size(781, 76)
        Me.PnlBusy.TabIndex = 70
        Me.PnlBusy.Visible = False
        '
        'txtServerPwdBusy
        '
        Me.txtServerPwdBusy.Location = New System.Drawing.Point(702, 51)
        Me.txtServerPwdBusy.Name = "txtServerPwdBusy"
        Me.txtServerPwdBusy.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtServerPwdBusy.Size = New System.Drawing.Size(70, 21)
        Me.txtServerPwdBusy.TabIndex = 39
        Me.txtServerPwdBusy.Text = "."
        '
        'lblSqlServerPass
        '
        Me.lblSqlServerPass.AutoSize = True
        Me.lblSqlServerPass.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSqlServerPass.Location = New System.Drawing.Point(621, 55)
        Me.lblSqlServerPass.Name = "lblSqlServerPass"
        Me.lblSqlServerPass.Size = New System.Drawing.Size(77, 13)
        Me.lblSqlServerPass.TabIndex = 38
        Me.lblSqlServerPass.Text = "Password :"
        '
        'txtServerUserBusy
        '
        Me.txtServerUserBusy.Location = New System.Drawing.Point(525, 51)
        Me.txtServerUserBusy.Name = "txtServerUserBusy"
        Me.txtServerUserBusy.Size = New System.Drawing.Size(91, 21)
        Me.txtServerUserBusy.TabIndex = 37
        Me.txtServerUserBusy.Text = "."
        '
        'lblSQLServerUser
        '
        Me.lblSQLServerUser.AutoSize = True
        Me.lblSQLServerUser.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSQLServerUser.Location = New System.Drawing.Point(472, 55)
        Me.lblSQLServerUser.Name = "lblSQLServerUser"
        Me.lblSQLServerUser.Size = New System.Drawing.Size(45, 13)
        Me.lblSQLServerUser.TabIndex = 36
        Me.lblSQLServerUser.Text = "User :"
        '
        'txtServerIpBusy
        '
        Me.txtServerIpBusy.Location = New System.Drawing.Point(369, 50)
        Me.txtServerIpBusy.Name = "txtServerIpBusy"
        Me.txtServerIpBusy.Size = New System.Drawing.Size(91, 21)
        Me.txtServerIpBusy.TabIndex = 35
        Me.txtServerIpBusy.Text = "."
        '
        'lblSQLServerName
        '
        Me.lblSQLServerName.AutoSize = True
        Me.lblSQLServerName.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSQLServerName.Location = New System.Drawing.Point(307, 54)
        Me.lblSQLServerName.Name = "lblSQLServerName"
        Me.lblSQLServerName.Size = New System.Drawing.Size(59, 13)
        Me.lblSQLServerName.TabIndex = 34
        Me.lblSQLServerName.Text = "Server :"
        '
        'CmbDataType
        '
        Me.CmbDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDataType.FormattingEnabled = True
        Me.CmbDataType.Items.AddRange(New Object() {"MSAccess", "SQLServer"})
        Me.CmbDataType.Location = New System.Drawing.Point(524, 22)
        Me.CmbDataType.Name = "CmbDataType"
        Me.CmbDataType.Size = New System.Drawing.Size(95, 21)
        Me.CmbDataType.TabIndex = 33
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(445, 26)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(76, 13)
        Me.Label30.TabIndex = 32
        Me.Label30.Text = "Database :"
        '
        'txtBusyDataPath
        '
        Me.txtBusyDataPath.Location = New System.Drawing.Point(127, 49)
        Me.txtBusyDataPath.Name = "txtBusyDataPath"
        Me.txtBusyDataPath.Size = New System.Drawing.Size(162, 21)
        Me.txtBusyDataPath.TabIndex = 31
        Me.txtBusyDataPath.Text = "C:\BusyWin\Data"
        '
        'lblAccessDataPath
        '
        Me.lblAccessDataPath.AutoSize = True
        Me.lblAccessDataPath.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccessDataPath.Location = New System.Drawing.Point(48, 53)
        Me.lblAccessDataPath.Name = "lblAccessDataPath"
        Me.lblAccessDataPath.Size = New System.Drawing.Size(78, 13)
        Me.lblAccessDataPath.TabIndex = 30
        Me.lblAccessDataPath.Text = "Data Path :"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(6, 4)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(79, 13)
        Me.Label28.TabIndex = 29
        Me.Label28.Text = "Busy Setup"
        '
        'cmbBusyVersion
        '
        Me.cmbBusyVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBusyVersion.FormattingEnabled = True
        Me.cmbBusyVersion.Items.AddRange(New Object() {"14", "15", "16", "17"})
        Me.cmbBusyVersion.Location = New System.Drawing.Point(370, 23)
        Me.cmbBusyVersion.Name = "cmbBusyVersion"
        Me.cmbBusyVersion.Size = New System.Drawing.Size(63, 21)
        Me.cmbBusyVersion.TabIndex = 28
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(303, 27)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(64, 13)
        Me.Label19.TabIndex = 4
        Me.Label19.Text = "Version :"
        '
        'txtBusyAppPath
        '
        Me.txtBusyAppPath.Location = New System.Drawing.Point(128, 21)
        Me.txtBusyAppPath.Name = "txtBusyAppPath"
        Me.txtBusyAppPath.Size = New System.Drawing.Size(161, 21)
        Me.txtBusyAppPath.TabIndex = 5
        Me.txtBusyAppPath.Text = "C:\BusyWin"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(6, 25)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(121, 13)
        Me.Label27.TabIndex = 0
        Me.Label27.Text = "Application Path :"
        '
        'BtLoadCompany
        '
        Me.BtLoadCompany.Enabled = False
        Me.BtLoadCompany.Location = New System.Drawing.Point(131, 55)
        Me.BtLoadCompany.Name = "BtLoadCompany"
        Me.BtLoadCompany.Size = New System.Drawing.Size(58, 23)
        Me.BtLoadCompany.TabIndex = 69
        Me.BtLoadCompany.Text = "Load"
        Me.BtLoadCompany.UseVisualStyleBackColor = True
        Me.BtLoadCompany.Visible = False
        '
        'cmbISDCode
        '
        Me.cmbISDCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbISDCode.FormattingEnabled = True
        Me.cmbISDCode.ItemHeight = 13
        Me.cmbISDCode.Items.AddRange(New Object() {"+91"})
        Me.cmbISDCode.Location = New System.Drawing.Point(134, 274)
        Me.cmbISDCode.Name = "cmbISDCode"
        Me.cmbISDCode.Size = New System.Drawing.Size(51, 21)
        Me.cmbISDCode.TabIndex = 68
        '
        'pnlUrl
        '
        Me.pnlUrl.Controls.Add(Me.cmbMethod)
        Me.pnlUrl.Controls.Add(Me.Button6)
        Me.pnlUrl.Controls.Add(Me.Label24)
        Me.pnlUrl.Controls.Add(Me.txtUrl)
        Me.pnlUrl.Controls.Add(Me.Label26)
        Me.pnlUrl.Location = New System.Drawing.Point(384, 56)
        Me.pnlUrl.Name = "pnlUrl"
        Me.pnlUrl.Size = New System.Drawing.Size(390, 23)
        Me.pnlUrl.TabIndex = 67
        Me.pnlUrl.Visible = False
        '
        'cmbMethod
        '
        Me.cmbMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMethod.FormattingEnabled = True
        Me.cmbMethod.Items.AddRange(New Object() {"GET", "POST"})
        Me.cmbMethod.Location = New System.Drawing.Point(283, 1)
        Me.cmbMethod.Name = "cmbMethod"
        Me.cmbMethod.Size = New System.Drawing.Size(63, 21)
        Me.cmbMethod.TabIndex = 28
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(352, 1)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(36, 22)
        Me.Button6.TabIndex = 8
        Me.Button6.Text = "OK"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(224, 5)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(54, 13)
        Me.Label24.TabIndex = 4
        Me.Label24.Text = "Method"
        '
        'txtUrl
        '
        Me.txtUrl.Location = New System.Drawing.Point(43, 1)
        Me.txtUrl.Name = "txtUrl"
        Me.txtUrl.Size = New System.Drawing.Size(173, 21)
        Me.txtUrl.TabIndex = 5
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(6, 5)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(31, 13)
        Me.Label26.TabIndex = 0
        Me.Label26.Text = "URL"
        '
        'pnlTally
        '
        Me.pnlTally.BackColor = System.Drawing.Color.Transparent
        Me.pnlTally.Controls.Add(Me.Button1)
        Me.pnlTally.Controls.Add(Me.Label17)
        Me.pnlTally.Controls.Add(Me.txtPort)
        Me.pnlTally.Controls.Add(Me.Label12)
        Me.pnlTally.Controls.Add(Me.TxtIp)
        Me.pnlTally.Location = New System.Drawing.Point(17, 81)
        Me.pnlTally.Name = "pnlTally"
        Me.pnlTally.Size = New System.Drawing.Size(360, 36)
        Me.pnlTally.TabIndex = 63
        Me.pnlTally.Visible = False
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(284, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(58, 21)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Test"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(199, 11)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(34, 13)
        Me.Label17.TabIndex = 65
        Me.Label17.Text = "Port"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(238, 8)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(40, 21)
        Me.txtPort.TabIndex = 3
        Me.txtPort.Text = "9000"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(5, 5)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(90, 26)
        Me.Label12.TabIndex = 64
        Me.Label12.Text = "Tally PC " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Ip Address)"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtIp
        '
        Me.TxtIp.Location = New System.Drawing.Point(115, 8)
        Me.TxtIp.Name = "TxtIp"
        Me.TxtIp.Size = New System.Drawing.Size(82, 21)
        Me.TxtIp.TabIndex = 2
        Me.TxtIp.Text = "127.0.0.1"
        '
        'pnlOdbc
        '
        Me.pnlOdbc.Controls.Add(Me.Button4)
        Me.pnlOdbc.Controls.Add(Me.txtDSNPwd)
        Me.pnlOdbc.Controls.Add(Me.Label23)
        Me.pnlOdbc.Controls.Add(Me.txtDsnUID)
        Me.pnlOdbc.Controls.Add(Me.Label22)
        Me.pnlOdbc.Controls.Add(Me.txtDsnName)
        Me.pnlOdbc.Controls.Add(Me.Label21)
        Me.pnlOdbc.Location = New System.Drawing.Point(383, 56)
        Me.pnlOdbc.Name = "pnlOdbc"
        Me.pnlOdbc.Size = New System.Drawing.Size(390, 23)
        Me.pnlOdbc.TabIndex = 62
        Me.pnlOdbc.Visible = False
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(330, 1)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(58, 21)
        Me.Button4.TabIndex = 8
        Me.Button4.Text = "Test"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'txtDSNPwd
        '
        Me.txtDSNPwd.Location = New System.Drawing.Point(260, 1)
        Me.txtDSNPwd.Name = "txtDSNPwd"
        Me.txtDSNPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtDSNPwd.Size = New System.Drawing.Size(65, 21)
        Me.txtDSNPwd.TabIndex = 7
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(214, 5)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(44, 13)
        Me.Label23.TabIndex = 6
        Me.Label23.Text = "PWD :"
        '
        'txtDsnUID
        '
        Me.txtDsnUID.Location = New System.Drawing.Point(147, 1)
        Me.txtDsnUID.Name = "txtDsnUID"
        Me.txtDsnUID.Size = New System.Drawing.Size(64, 21)
        Me.txtDsnUID.TabIndex = 6
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(107, 5)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(39, 13)
        Me.Label22.TabIndex = 4
        Me.Label22.Text = "UID :"
        '
        'txtDsnName
        '
        Me.txtDsnName.Location = New System.Drawing.Point(41, 1)
        Me.txtDsnName.Name = "txtDsnName"
        Me.txtDsnName.Size = New System.Drawing.Size(62, 21)
        Me.txtDsnName.TabIndex = 5
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(4, 5)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(33, 13)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "DSN"
        '
        'TxtSTN
        '
        Me.TxtSTN.Location = New System.Drawing.Point(544, 93)
        Me.TxtSTN.Name = "TxtSTN"
        Me.TxtSTN.Size = New System.Drawing.Size(227, 21)
        Me.TxtSTN.TabIndex = 17
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(417, 96)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(109, 13)
        Me.Label10.TabIndex = 47
        Me.Label10.Text = "Service Tax No."
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkCustomAccID)
        Me.GroupBox2.Controls.Add(Me.LinkLabel1)
        Me.GroupBox2.Controls.Add(Me.txtActvCode)
        Me.GroupBox2.Location = New System.Drawing.Point(543, 239)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(228, 77)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Fill ElmeTro ID"
        '
        'chkCustomAccID
        '
        Me.chkCustomAccID.AutoSize = True
        Me.chkCustomAccID.Location = New System.Drawing.Point(16, 54)
        Me.chkCustomAccID.Name = "chkCustomAccID"
        Me.chkCustomAccID.Size = New System.Drawing.Size(135, 17)
        Me.chkCustomAccID.TabIndex = 25
        Me.chkCustomAccID.Text = "Choose Custom ID"
        Me.chkCustomAccID.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(159, 75)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(69, 13)
        Me.LinkLabel1.TabIndex = 24
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Tag = "http://www.vendor.example/buy.htm"
        Me.LinkLabel1.Text = "Buy Online"
        Me.LinkLabel1.Visible = False
        '
        'txtActvCode
        '
        Me.txtActvCode.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtActvCode.ForeColor = System.Drawing.Color.Red
        Me.txtActvCode.Location = New System.Drawing.Point(15, 20)
        Me.txtActvCode.Name = "txtActvCode"
        Me.txtActvCode.Size = New System.Drawing.Size(194, 27)
        Me.txtActvCode.TabIndex = 23
        '
        'ChkShare
        '
        Me.ChkShare.AutoSize = True
        Me.ChkShare.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkShare.Location = New System.Drawing.Point(544, 238)
        Me.ChkShare.Name = "ChkShare"
        Me.ChkShare.Size = New System.Drawing.Size(242, 17)
        Me.ChkShare.TabIndex = 22
        Me.ChkShare.Text = "Allow share Company contact details?"
        Me.ChkShare.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ChkShare.UseVisualStyleBackColor = True
        Me.ChkShare.Visible = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(471, 182)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(59, 13)
        Me.Label16.TabIndex = 57
        Me.Label16.Text = "Website"
        '
        'TxtWebsite
        '
        Me.TxtWebsite.Location = New System.Drawing.Point(543, 180)
        Me.TxtWebsite.Name = "TxtWebsite"
        Me.TxtWebsite.Size = New System.Drawing.Size(227, 21)
        Me.TxtWebsite.TabIndex = 20
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(430, 155)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(100, 13)
        Me.Label15.TabIndex = 55
        Me.Label15.Text = "Email Address"
        '
        'TxtEmail
        '
        Me.TxtEmail.Location = New System.Drawing.Point(543, 153)
        Me.TxtEmail.Name = "TxtEmail"
        Me.TxtEmail.Size = New System.Drawing.Size(227, 21)
        Me.TxtEmail.TabIndex = 19
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(421, 128)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(109, 13)
        Me.Label14.TabIndex = 53
        Me.Label14.Text = "Contact Person "
        '
        'TxtContactTo
        '
        Me.TxtContactTo.Location = New System.Drawing.Point(543, 124)
        Me.TxtContactTo.Name = "TxtContactTo"
        Me.TxtContactTo.Size = New System.Drawing.Size(227, 21)
        Me.TxtContactTo.TabIndex = 18
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(663, 335)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(106, 23)
        Me.BtnCancel.TabIndex = 26
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnSubmit
        '
        Me.BtnSubmit.Enabled = False
        Me.BtnSubmit.Location = New System.Drawing.Point(542, 336)
        Me.BtnSubmit.Name = "BtnSubmit"
        Me.BtnSubmit.Size = New System.Drawing.Size(115, 23)
        Me.BtnSubmit.TabIndex = 25
        Me.BtnSubmit.Text = "Submit"
        Me.BtnSubmit.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(60, 336)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(55, 13)
        Me.Label9.TabIndex = 46
        Me.Label9.Text = "TIN No."
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(56, 305)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 13)
        Me.Label8.TabIndex = 45
        Me.Label8.Text = "PAN No."
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(38, 274)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(74, 13)
        Me.Label7.TabIndex = 44
        Me.Label7.Text = "Mobile No."
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(40, 243)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 13)
        Me.Label6.TabIndex = 43
        Me.Label6.Text = "Phone No."
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(72, 212)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(40, 13)
        Me.Label5.TabIndex = 42
        Me.Label5.Text = "City*"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(63, 181)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 13)
        Me.Label4.TabIndex = 41
        Me.Label4.Text = "State*"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(46, 150)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 13)
        Me.Label3.TabIndex = 40
        Me.Label3.Text = "Country*"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(52, 119)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 39
        Me.Label2.Text = "Address"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(56, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "Name *"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TxtTinNo
        '
        Me.TxtTinNo.Location = New System.Drawing.Point(132, 336)
        Me.TxtTinNo.Name = "TxtTinNo"
        Me.TxtTinNo.Size = New System.Drawing.Size(227, 21)
        Me.TxtTinNo.TabIndex = 16
        '
        'TxtPanNo
        '
        Me.TxtPanNo.Location = New System.Drawing.Point(132, 305)
        Me.TxtPanNo.Name = "TxtPanNo"
        Me.TxtPanNo.Size = New System.Drawing.Size(227, 21)
        Me.TxtPanNo.TabIndex = 15
        '
        'TxtMobileNo
        '
        Me.TxtMobileNo.Location = New System.Drawing.Point(191, 274)
        Me.TxtMobileNo.MaxLength = 10
        Me.TxtMobileNo.Name = "TxtMobileNo"
        Me.TxtMobileNo.Size = New System.Drawing.Size(166, 21)
        Me.TxtMobileNo.TabIndex = 14
        '
        'TxtPhNo
        '
        Me.TxtPhNo.Location = New System.Drawing.Point(132, 243)
        Me.TxtPhNo.Name = "TxtPhNo"
        Me.TxtPhNo.Size = New System.Drawing.Size(227, 21)
        Me.TxtPhNo.TabIndex = 13
        '
        'TxtName
        '
        Me.TxtName.Location = New System.Drawing.Point(132, 29)
        Me.TxtName.Name = "TxtName"
        Me.TxtName.Size = New System.Drawing.Size(406, 21)
        Me.TxtName.TabIndex = 1
        '
        'TxtAddress
        '
        Me.TxtAddress.Location = New System.Drawing.Point(132, 119)
        Me.TxtAddress.Name = "TxtAddress"
        Me.TxtAddress.Size = New System.Drawing.Size(227, 21)
        Me.TxtAddress.TabIndex = 9
        '
        'CmbCity
        '
        Me.CmbCity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCity.FormattingEnabled = True
        Me.CmbCity.Location = New System.Drawing.Point(132, 212)
        Me.CmbCity.Name = "CmbCity"
        Me.CmbCity.Size = New System.Drawing.Size(227, 21)
        Me.CmbCity.TabIndex = 12
        '
        'CmbState
        '
        Me.CmbState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbState.FormattingEnabled = True
        Me.CmbState.Location = New System.Drawing.Point(132, 181)
        Me.CmbState.Name = "CmbState"
        Me.CmbState.Size = New System.Drawing.Size(227, 21)
        Me.CmbState.TabIndex = 11
        '
        'CmbCountry
        '
        Me.CmbCountry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCountry.FormattingEnabled = True
        Me.CmbCountry.ItemHeight = 13
        Me.CmbCountry.Location = New System.Drawing.Point(132, 150)
        Me.CmbCountry.Name = "CmbCountry"
        Me.CmbCountry.Size = New System.Drawing.Size(227, 21)
        Me.CmbCountry.TabIndex = 10
        '
        'Label25
        '
        Me.Label25.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(400, 206)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(130, 37)
        Me.Label25.TabIndex = 66
        Me.Label25.Text = "Books Starting Date (yyyymmdd)"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBooksFrom
        '
        Me.txtBooksFrom.Enabled = False
        Me.txtBooksFrom.Location = New System.Drawing.Point(543, 207)
        Me.txtBooksFrom.MaxLength = 6
        Me.txtBooksFrom.Name = "txtBooksFrom"
        Me.txtBooksFrom.Size = New System.Drawing.Size(63, 21)
        Me.txtBooksFrom.TabIndex = 21
        '
        'RsCompany
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(807, 505)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "RsCompany"
        Me.Padding = New System.Windows.Forms.Padding(10)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Register New Company"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.grpConfigure.ResumeLayout(False)
        Me.grpConfigure.PerformLayout()
        Me.pnlConfig.ResumeLayout(False)
        Me.pnlConfig.PerformLayout()
        Me.pnlChkID.ResumeLayout(False)
        Me.pnlChkID.PerformLayout()
        Me.PnlBusy.ResumeLayout(False)
        Me.PnlBusy.PerformLayout()
        Me.pnlUrl.ResumeLayout(False)
        Me.pnlUrl.PerformLayout()
        Me.pnlTally.ResumeLayout(False)
        Me.pnlTally.PerformLayout()
        Me.pnlOdbc.ResumeLayout(False)
        Me.pnlOdbc.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnSubmit As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtSTN As System.Windows.Forms.TextBox
    Friend WithEvents TxtTinNo As System.Windows.Forms.TextBox
    Friend WithEvents TxtPanNo As System.Windows.Forms.TextBox
    Friend WithEvents TxtMobileNo As System.Windows.Forms.TextBox
    Friend WithEvents TxtPhNo As System.Windows.Forms.TextBox
    Friend WithEvents TxtName As System.Windows.Forms.ComboBox
    Friend WithEvents TxtAddress As System.Windows.Forms.TextBox
    Friend WithEvents CmbCity As System.Windows.Forms.ComboBox
    Friend WithEvents CmbState As System.Windows.Forms.ComboBox
    Friend WithEvents CmbCountry As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TxtContactTo As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TxtWebsite As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TxtEmail As System.Windows.Forms.TextBox
    Friend WithEvents ChkShare As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents txtActvCode As System.Windows.Forms.TextBox
    Friend WithEvents grpConfigure As System.Windows.Forms.GroupBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents CmbSoftware As System.Windows.Forms.ComboBox
    Friend WithEvents pnlOdbc As System.Windows.Forms.Panel
    Friend WithEvents txtDSNPwd As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtDsnUID As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtDsnName As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents pnlConfig As System.Windows.Forms.Panel
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents txtFilePath As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents pnlTally As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TxtIp As System.Windows.Forms.TextBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents txtBooksFrom As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents pnlUrl As System.Windows.Forms.Panel
    Friend WithEvents cmbMethod As System.Windows.Forms.ComboBox
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtUrl As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents cmbISDCode As System.Windows.Forms.ComboBox
    Friend WithEvents BtLoadCompany As System.Windows.Forms.Button
    Friend WithEvents PnlBusy As System.Windows.Forms.Panel
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents cmbBusyVersion As System.Windows.Forms.ComboBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtBusyAppPath As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtBusyDataPath As System.Windows.Forms.TextBox
    Friend WithEvents lblAccessDataPath As System.Windows.Forms.Label
    Friend WithEvents CmbDataType As System.Windows.Forms.ComboBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents txtServerIpBusy As System.Windows.Forms.TextBox
    Friend WithEvents lblSQLServerName As System.Windows.Forms.Label
    Friend WithEvents txtServerUserBusy As System.Windows.Forms.TextBox
    Friend WithEvents lblSQLServerUser As System.Windows.Forms.Label
    Friend WithEvents txtServerPwdBusy As System.Windows.Forms.TextBox
    Friend WithEvents lblSqlServerPass As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkCustomAccID As System.Windows.Forms.CheckBox
    Friend WithEvents pnlChkID As System.Windows.Forms.Panel
    Friend WithEvents btChkIDOK As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents txtChkID As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Label31 As System.Windows.Forms.Label
End Class
