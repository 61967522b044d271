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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RsCompany))
        Me.Label13 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmbISDCode = New System.Windows.Forms.ComboBox
        Me.grpConfigure = New System.Windows.Forms.GroupBox
        Me.Button5 = New System.Windows.Forms.Button
        Me.pnlConfig = New System.Windows.Forms.Panel
        Me.Label20 = New System.Windows.Forms.Label
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.txtFilePath = New System.Windows.Forms.TextBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.CmbSoftware = New System.Windows.Forms.ComboBox
        Me.pnlUrl = New System.Windows.Forms.Panel
        Me.cmbMethod = New System.Windows.Forms.ComboBox
        Me.Button6 = New System.Windows.Forms.Button
        Me.Label24 = New System.Windows.Forms.Label
        Me.txtUrl = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.pnlTally = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.TxtIp = New System.Windows.Forms.TextBox
        Me.pnlOdbc = New System.Windows.Forms.Panel
        Me.Button4 = New System.Windows.Forms.Button
        Me.txtDSNPwd = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.txtDsnUID = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.txtDsnName = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.TxtSTN = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.txtActvCode = New System.Windows.Forms.TextBox
        Me.ChkShare = New System.Windows.Forms.CheckBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.TxtWebsite = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.TxtEmail = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.TxtContactTo = New System.Windows.Forms.TextBox
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnSubmit = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.TxtTinNo = New System.Windows.Forms.TextBox
        Me.TxtPanNo = New System.Windows.Forms.TextBox
        Me.TxtMobileNo = New System.Windows.Forms.TextBox
        Me.TxtPhNo = New System.Windows.Forms.TextBox
        Me.TxtName = New System.Windows.Forms.TextBox
        Me.TxtAddress = New System.Windows.Forms.TextBox
        Me.CmbCity = New System.Windows.Forms.ComboBox
        Me.CmbState = New System.Windows.Forms.ComboBox
        Me.CmbCountry = New System.Windows.Forms.ComboBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.txtBooksFrom = New System.Windows.Forms.TextBox
        Me.GroupBox1.SuspendLayout()
        Me.grpConfigure.SuspendLayout()
        Me.pnlConfig.SuspendLayout()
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
        Me.Label13.Location = New System.Drawing.Point(31, 15)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(272, 13)
        Me.Label13.TabIndex = 39
        Me.Label13.Text = "All fields are mandatory with asterisk (*) sign."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.grpConfigure)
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
        Me.GroupBox1.Size = New System.Drawing.Size(787, 353)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Company Information"
        '
        'cmbISDCode
        '
        Me.cmbISDCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbISDCode.FormattingEnabled = True
        Me.cmbISDCode.ItemHeight = 13
        Me.cmbISDCode.Items.AddRange(New Object() {"+91"})
        Me.cmbISDCode.Location = New System.Drawing.Point(134, 244)
        Me.cmbISDCode.Name = "cmbISDCode"
        Me.cmbISDCode.Size = New System.Drawing.Size(51, 21)
        Me.cmbISDCode.TabIndex = 68
        '
        'grpConfigure
        '
        Me.grpConfigure.Controls.Add(Me.Button5)
        Me.grpConfigure.Controls.Add(Me.pnlConfig)
        Me.grpConfigure.Controls.Add(Me.Label11)
        Me.grpConfigure.Controls.Add(Me.CmbSoftware)
        Me.grpConfigure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpConfigure.Location = New System.Drawing.Point(3, 17)
        Me.grpConfigure.Name = "grpConfigure"
        Me.grpConfigure.Size = New System.Drawing.Size(781, 333)
        Me.grpConfigure.TabIndex = 61
        Me.grpConfigure.TabStop = False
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
        'pnlConfig
        '
        Me.pnlConfig.Controls.Add(Me.Label20)
        Me.pnlConfig.Controls.Add(Me.CheckBox1)
        Me.pnlConfig.Controls.Add(Me.Button2)
        Me.pnlConfig.Controls.Add(Me.txtFilePath)
        Me.pnlConfig.Controls.Add(Me.Button3)
        Me.pnlConfig.Controls.Add(Me.Label18)
        Me.pnlConfig.Location = New System.Drawing.Point(0, 55)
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
        Me.Label20.Text = "* For Network PC, Use IP address for folder path. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(eg. : \\192.168.0.1\your Ta" & _
            "lly folder )"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(15, 107)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(231, 17)
        Me.CheckBox1.TabIndex = 30
        Me.CheckBox1.Text = "If already configured, Skip this step"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(119, 133)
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
        Me.CmbSoftware.Items.AddRange(New Object() {"Tally Solutions", "ODBC", "URL / HTTP Post"})
        Me.CmbSoftware.Location = New System.Drawing.Point(165, 26)
        Me.CmbSoftware.Name = "CmbSoftware"
        Me.CmbSoftware.Size = New System.Drawing.Size(227, 21)
        Me.CmbSoftware.TabIndex = 27
        '
        'pnlUrl
        '
        Me.pnlUrl.Controls.Add(Me.cmbMethod)
        Me.pnlUrl.Controls.Add(Me.Button6)
        Me.pnlUrl.Controls.Add(Me.Label24)
        Me.pnlUrl.Controls.Add(Me.txtUrl)
        Me.pnlUrl.Controls.Add(Me.Label26)
        Me.pnlUrl.Location = New System.Drawing.Point(384, 29)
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
        Me.pnlTally.Location = New System.Drawing.Point(17, 51)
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
        Me.pnlOdbc.Location = New System.Drawing.Point(383, 29)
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
        Me.TxtSTN.Location = New System.Drawing.Point(544, 63)
        Me.TxtSTN.Name = "TxtSTN"
        Me.TxtSTN.Size = New System.Drawing.Size(227, 21)
        Me.TxtSTN.TabIndex = 17
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(417, 66)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(109, 13)
        Me.Label10.TabIndex = 47
        Me.Label10.Text = "Service Tax No."
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.LinkLabel1)
        Me.GroupBox2.Controls.Add(Me.txtActvCode)
        Me.GroupBox2.Location = New System.Drawing.Point(543, 223)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(228, 71)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Activation Code"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(137, 52)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(69, 13)
        Me.LinkLabel1.TabIndex = 24
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Tag = "http://www.vendor.example/buy.htm"
        Me.LinkLabel1.Text = "Buy Online"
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
        Me.ChkShare.Location = New System.Drawing.Point(544, 208)
        Me.ChkShare.Name = "ChkShare"
        Me.ChkShare.Size = New System.Drawing.Size(242, 17)
        Me.ChkShare.TabIndex = 22
        Me.ChkShare.Text = "Allow share Company contact details?"
        Me.ChkShare.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ChkShare.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(471, 152)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(59, 13)
        Me.Label16.TabIndex = 57
        Me.Label16.Text = "Website"
        '
        'TxtWebsite
        '
        Me.TxtWebsite.Location = New System.Drawing.Point(543, 150)
        Me.TxtWebsite.Name = "TxtWebsite"
        Me.TxtWebsite.Size = New System.Drawing.Size(227, 21)
        Me.TxtWebsite.TabIndex = 20
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(430, 125)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(100, 13)
        Me.Label15.TabIndex = 55
        Me.Label15.Text = "Email Address"
        '
        'TxtEmail
        '
        Me.TxtEmail.Location = New System.Drawing.Point(543, 123)
        Me.TxtEmail.Name = "TxtEmail"
        Me.TxtEmail.Size = New System.Drawing.Size(227, 21)
        Me.TxtEmail.TabIndex = 19
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(421, 98)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(109, 13)
        Me.Label14.TabIndex = 53
        Me.Label14.Text = "Contact Person "
        '
        'TxtContactTo
        '
        Me.TxtContactTo.Location = New System.Drawing.Point(543, 94)
        Me.TxtContactTo.Name = "TxtContactTo"
        Me.TxtContactTo.Size = New System.Drawing.Size(227, 21)
        Me.TxtContactTo.TabIndex = 18
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(663, 305)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(106, 23)
        Me.BtnCancel.TabIndex = 26
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnSubmit
        '
        Me.BtnSubmit.Enabled = False
        Me.BtnSubmit.Location = New System.Drawing.Point(542, 306)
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
        Me.Label9.Location = New System.Drawing.Point(60, 306)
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
        Me.Label8.Location = New System.Drawing.Point(56, 275)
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
        Me.Label7.Location = New System.Drawing.Point(38, 244)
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
        Me.Label6.Location = New System.Drawing.Point(40, 213)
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
        Me.Label5.Location = New System.Drawing.Point(72, 182)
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
        Me.Label4.Location = New System.Drawing.Point(63, 151)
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
        Me.Label3.Location = New System.Drawing.Point(46, 120)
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
        Me.Label2.Location = New System.Drawing.Point(52, 89)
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
        Me.TxtTinNo.Location = New System.Drawing.Point(132, 306)
        Me.TxtTinNo.Name = "TxtTinNo"
        Me.TxtTinNo.Size = New System.Drawing.Size(227, 21)
        Me.TxtTinNo.TabIndex = 16
        '
        'TxtPanNo
        '
        Me.TxtPanNo.Location = New System.Drawing.Point(132, 275)
        Me.TxtPanNo.Name = "TxtPanNo"
        Me.TxtPanNo.Size = New System.Drawing.Size(227, 21)
        Me.TxtPanNo.TabIndex = 15
        '
        'TxtMobileNo
        '
        Me.TxtMobileNo.Location = New System.Drawing.Point(191, 244)
        Me.TxtMobileNo.MaxLength = 10
        Me.TxtMobileNo.Name = "TxtMobileNo"
        Me.TxtMobileNo.Size = New System.Drawing.Size(166, 21)
        Me.TxtMobileNo.TabIndex = 14
        '
        'TxtPhNo
        '
        Me.TxtPhNo.Location = New System.Drawing.Point(132, 213)
        Me.TxtPhNo.Name = "TxtPhNo"
        Me.TxtPhNo.Size = New System.Drawing.Size(227, 21)
        Me.TxtPhNo.TabIndex = 13
        '
        'TxtName
        '
        Me.TxtName.Location = New System.Drawing.Point(132, 29)
        Me.TxtName.Name = "TxtName"
        Me.TxtName.Size = New System.Drawing.Size(227, 21)
        Me.TxtName.TabIndex = 1
        '
        'TxtAddress
        '
        Me.TxtAddress.Location = New System.Drawing.Point(132, 89)
        Me.TxtAddress.Name = "TxtAddress"
        Me.TxtAddress.Size = New System.Drawing.Size(227, 21)
        Me.TxtAddress.TabIndex = 9
        '
        'CmbCity
        '
        Me.CmbCity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCity.FormattingEnabled = True
        Me.CmbCity.Location = New System.Drawing.Point(132, 182)
        Me.CmbCity.Name = "CmbCity"
        Me.CmbCity.Size = New System.Drawing.Size(227, 21)
        Me.CmbCity.TabIndex = 12
        '
        'CmbState
        '
        Me.CmbState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbState.FormattingEnabled = True
        Me.CmbState.Location = New System.Drawing.Point(132, 151)
        Me.CmbState.Name = "CmbState"
        Me.CmbState.Size = New System.Drawing.Size(227, 21)
        Me.CmbState.TabIndex = 11
        '
        'CmbCountry
        '
        Me.CmbCountry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCountry.FormattingEnabled = True
        Me.CmbCountry.ItemHeight = 13
        Me.CmbCountry.Location = New System.Drawing.Point(132, 120)
        Me.CmbCountry.Name = "CmbCountry"
        Me.CmbCountry.Size = New System.Drawing.Size(227, 21)
        Me.CmbCountry.TabIndex = 10
        '
        'Label25
        '
        Me.Label25.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(400, 176)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(130, 37)
        Me.Label25.TabIndex = 66
        Me.Label25.Text = "Books Starting Date (yyyymmdd)"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBooksFrom
        '
        Me.txtBooksFrom.Enabled = False
        Me.txtBooksFrom.Location = New System.Drawing.Point(543, 177)
        Me.txtBooksFrom.MaxLength = 6
        Me.txtBooksFrom.Name = "txtBooksFrom"
        Me.txtBooksFrom.Size = New System.Drawing.Size(63, 21)
        Me.txtBooksFrom.TabIndex = 21
        '
        'RsCompany
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(807, 373)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label13)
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
End Class
