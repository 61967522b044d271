<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainMDIForm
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainMDIForm))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.TreeViewMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DisconnectPartyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TemporaryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PermanentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GenerateApiStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SendStatementToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StatementRequestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ReconsilationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SettingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.pnlMainMdi = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.TvCompany = New System.Windows.Forms.TreeView
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.LinkLabel7 = New System.Windows.Forms.LinkLabel
        Me.LinkLabel6 = New System.Windows.Forms.LinkLabel
        Me.LinkLabel5 = New System.Windows.Forms.LinkLabel
        Me.LinkLabel4 = New System.Windows.Forms.LinkLabel
        Me.LinkLabel3 = New System.Windows.Forms.LinkLabel
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.tlStrip = New System.Windows.Forms.ToolStrip
        Me.tlRegisterCompany = New System.Windows.Forms.ToolStripButton
        Me.tlSetting = New System.Windows.Forms.ToolStripButton
        Me.tlLogout = New System.Windows.Forms.ToolStripButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.pcLogo = New System.Windows.Forms.PictureBox
        Me.TreeViewMenu.SuspendLayout()
        Me.pnlMainMdi.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.tlStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.pcLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'NotifyIcon1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "ElmeTro"
        'TreeViewMenu
        Me.TreeViewMenu.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.TreeViewMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DisconnectPartyToolStripMenuItem, Me.GenerateApiStripMenuItem, Me.SendStatementToolStripMenuItem, Me.StatementRequestToolStripMenuItem, Me.ReconsilationToolStripMenuItem, Me.SettingToolStripMenuItem})
        Me.TreeViewMenu.Name = "TreeViewMenu"
        Me.TreeViewMenu.Size = New System.Drawing.Size(272, 136)
        'DisconnectPartyToolStripMenuItem
        Me.DisconnectPartyToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TemporaryToolStripMenuItem, Me.PermanentToolStripMenuItem})
        Me.DisconnectPartyToolStripMenuItem.Image = CType(resources.GetObject("DisconnectPartyToolStripMenuItem.Image"), System.Drawing.Image)
        Me.DisconnectPartyToolStripMenuItem.Name = "DisconnectPartyToolStripMenuItem"
        Me.DisconnectPartyToolStripMenuItem.Size = New System.Drawing.Size(271, 22)
        Me.DisconnectPartyToolStripMenuItem.Text = "Disconnect"
        'TemporaryToolStripMenuItem
        Me.TemporaryToolStripMenuItem.Name = "TemporaryToolStripMenuItem"
        Me.TemporaryToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.TemporaryToolStripMenuItem.Text = "Temporary"
        'PermanentToolStripMenuItem
        Me.PermanentToolStripMenuItem.Name = "PermanentToolStripMenuItem"
        Me.PermanentToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.PermanentToolStripMenuItem.Text = "Permanent"
        'GenerateApiStripMenuItem
        Me.GenerateApiStripMenuItem.Name = "GenerateApiStripMenuItem"
        Me.GenerateApiStripMenuItem.Size = New System.Drawing.Size(271, 22)
        Me.GenerateApiStripMenuItem.Text = "Generate Api Key For Party"
        'SendStatementToolStripMenuItem
        Me.SendStatementToolStripMenuItem.Name = "SendStatementToolStripMenuItem"
        Me.SendStatementToolStripMenuItem.Size = New System.Drawing.Size(271, 22)
        Me.SendStatementToolStripMenuItem.Text = "Generate Api Key For Internal Use"
        'StatementRequestToolStripMenuItem
        Me.StatementRequestToolStripMenuItem.Name = "StatementRequestToolStripMenuItem"
        Me.StatementRequestToolStripMenuItem.Size = New System.Drawing.Size(271, 22)
        Me.StatementRequestToolStripMenuItem.Text = "Disable External Api"
        'ReconsilationToolStripMenuItem
        Me.ReconsilationToolStripMenuItem.Name = "ReconsilationToolStripMenuItem"
        Me.ReconsilationToolStripMenuItem.Size = New System.Drawing.Size(271, 22)
        Me.ReconsilationToolStripMenuItem.Text = "Reconciliation"
        Me.ReconsilationToolStripMenuItem.Visible = False
        'SettingToolStripMenuItem
        Me.SettingToolStripMenuItem.Name = "SettingToolStripMenuItem"
        Me.SettingToolStripMenuItem.Size = New System.Drawing.Size(271, 22)
        Me.SettingToolStripMenuItem.Text = "Settings"
        'pnlMainMdi
        Me.pnlMainMdi.Controls.Add(Me.Panel3)
        Me.pnlMainMdi.Controls.Add(Me.Panel4)
        Me.pnlMainMdi.Controls.Add(Me.Panel2)
        Me.pnlMainMdi.Controls.Add(Me.Panel1)
        Me.pnlMainMdi.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlMainMdi.Location = New System.Drawing.Point(0, 0)
        Me.pnlMainMdi.Name = "pnlMainMdi"
        Me.pnlMainMdi.Size = New System.Drawing.Size(259, 600)
        Me.pnlMainMdi.TabIndex = 10
        'Panel3
        Me.Panel3.Controls.Add(Me.TvCompany)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 99)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel3.Size = New System.Drawing.Size(259, 454)
        Me.Panel3.TabIndex = 13
        'TvCompany
        Me.TvCompany.BackColor = System.Drawing.Color.White
        Me.TvCompany.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TvCompany.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TvCompany.Location = New System.Drawing.Point(5, 5)
        Me.TvCompany.Name = "TvCompany"
        Me.TvCompany.Size = New System.Drawing.Size(249, 444)
        Me.TvCompany.TabIndex = 10
        'Panel4
        Me.Panel4.BackgroundImage = CType(resources.GetObject("Panel4.BackgroundImage"), System.Drawing.Image)
        Me.Panel4.Controls.Add(Me.LinkLabel7)
        Me.Panel4.Controls.Add(Me.LinkLabel6)
        Me.Panel4.Controls.Add(Me.LinkLabel5)
        Me.Panel4.Controls.Add(Me.LinkLabel4)
        Me.Panel4.Controls.Add(Me.LinkLabel3)
        Me.Panel4.Controls.Add(Me.LinkLabel2)
        Me.Panel4.Controls.Add(Me.LinkLabel1)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel4.Location = New System.Drawing.Point(0, 553)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(259, 47)
        Me.Panel4.TabIndex = 14
        'LinkLabel7
        Me.LinkLabel7.AutoSize = True
        Me.LinkLabel7.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel7.Location = New System.Drawing.Point(92, 25)
        Me.LinkLabel7.Name = "LinkLabel7"
        Me.LinkLabel7.Size = New System.Drawing.Size(103, 13)
        Me.LinkLabel7.TabIndex = 6
        Me.LinkLabel7.TabStop = True
        Me.LinkLabel7.Tag = "http://www.help-portal.example/en/?page_id=85"
        Me.LinkLabel7.Text = "Developer Guide"
        'LinkLabel6
        Me.LinkLabel6.AutoSize = True
        Me.LinkLabel6.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel6.Location = New System.Drawing.Point(5, 25)
        Me.LinkLabel6.Name = "LinkLabel6"
        Me.LinkLabel6.Size = New System.Drawing.Size(29, 13)
        Me.LinkLabel6.TabIndex = 5
        Me.LinkLabel6.TabStop = True
        Me.LinkLabel6.Tag = "http://www.help-portal.example/en/?page_id=723"
        Me.LinkLabel6.Text = "FAQ"
        'LinkLabel5
        Me.LinkLabel5.AutoSize = True
        Me.LinkLabel5.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel5.Location = New System.Drawing.Point(201, 25)
        Me.LinkLabel5.Name = "LinkLabel5"
        Me.LinkLabel5.Size = New System.Drawing.Size(51, 13)
        Me.LinkLabel5.TabIndex = 4
        Me.LinkLabel5.TabStop = True
        Me.LinkLabel5.Tag = "http://www.help-portal.example/en/?page_id=76"
        Me.LinkLabel5.Text = "Contact"
        'LinkLabel4
        Me.LinkLabel4.AutoSize = True
        Me.LinkLabel4.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel4.Location = New System.Drawing.Point(36, 25)
        Me.LinkLabel4.Name = "LinkLabel4"
        Me.LinkLabel4.Size = New System.Drawing.Size(52, 13)
        Me.LinkLabel4.TabIndex = 3
        Me.LinkLabel4.TabStop = True
        Me.LinkLabel4.Tag = "http://www.help-portal.example/en/?page_id=1381"
        Me.LinkLabel4.Text = "Support"
        'LinkLabel3
        Me.LinkLabel3.AutoSize = True
        Me.LinkLabel3.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel3.Location = New System.Drawing.Point(175, 6)
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.Size = New System.Drawing.Size(76, 13)
        Me.LinkLabel3.TabIndex = 2
        Me.LinkLabel3.TabStop = True
        Me.LinkLabel3.Tag = "http://www.help-portal.example/en/?page_id=94"
        Me.LinkLabel3.Text = "Video Guide"
        'LinkLabel2
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel2.Location = New System.Drawing.Point(94, 7)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(70, 13)
        Me.LinkLabel2.TabIndex = 1
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Tag = "http://www.help-portal.example/en/?page_id=1089"
        Me.LinkLabel2.Text = "User Guide"
        'LinkLabel1
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Location = New System.Drawing.Point(2, 7)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(94, 13)
        Me.LinkLabel1.TabIndex = 0
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Tag = "http://www.help-portal.example/en/?page_id=91"
        Me.LinkLabel1.Text = "Getting Started"
        'Panel2
        Me.Panel2.Controls.Add(Me.tlStrip)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 68)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(3)
        Me.Panel2.Size = New System.Drawing.Size(259, 31)
        Me.Panel2.TabIndex = 12
        'tlStrip
        Me.tlStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tlStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlRegisterCompany, Me.tlSetting, Me.tlLogout})
        Me.tlStrip.Location = New System.Drawing.Point(3, 3)
        Me.tlStrip.Name = "tlStrip"
        Me.tlStrip.Size = New System.Drawing.Size(253, 25)
        Me.tlStrip.Stretch = True
        Me.tlStrip.TabIndex = 0
        Me.tlStrip.Text = "Toolbar"
        'tlRegisterCompany
        Me.tlRegisterCompany.Image = CType(resources.GetObject("tlRegisterCompany.Image"), System.Drawing.Image)
        Me.tlRegisterCompany.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tlRegisterCompany.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlRegisterCompany.Name = "tlRegisterCompany"
        Me.tlRegisterCompany.Size = New System.Drawing.Size(76, 22)
        Me.tlRegisterCompany.Text = "Add"
        Me.tlRegisterCompany.ToolTipText = "Register Company"
        'tlSetting
        Me.tlSetting.Image = CType(resources.GetObject("tlSetting.Image"), System.Drawing.Image)
        Me.tlSetting.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlSetting.Name = "tlSetting"
        Me.tlSetting.Size = New System.Drawing.Size(64, 22)
        Me.tlSetting.Text = "Change Password"
        'tlLogout
        Me.tlLogout.Image = CType(resources.GetObject("tlLogout.Image"), System.Drawing.Image)
        Me.tlLogout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlLogout.Name = "tlLogout"
        Me.tlLogout.Size = New System.Drawing.Size(65, 22)
        Me.tlLogout.Text = "Logout"
        'Panel1
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.Controls.Add(Me.pcLogo)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(259, 68)
        Me.Panel1.TabIndex = 11
        'pcLogo
        Me.pcLogo.BackColor = System.Drawing.Color.Transparent
        Me.pcLogo.BackgroundImage = My.Resources.Resources.small_logo_New
        Me.pcLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pcLogo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pcLogo.Location = New System.Drawing.Point(0, 0)
        Me.pcLogo.Name = "pcLogo"
        Me.pcLogo.Size = New System.Drawing.Size(259, 68)
        Me.pcLogo.TabIndex = 7
        Me.pcLogo.TabStop = False
        'MainMDIForm
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1120, 600)
        Me.Controls.Add(Me.pnlMainMdi)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "MainMDIForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElmeTro - Manager"
        Me.TreeViewMenu.ResumeLayout(False)
        Me.pnlMainMdi.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.tlStrip.ResumeLayout(False)
        Me.tlStrip.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.pcLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
