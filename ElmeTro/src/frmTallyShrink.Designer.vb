<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTallyShrink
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTallyShrink))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lvVoucherType = New System.Windows.Forms.ListBox
        Me.btSync = New System.Windows.Forms.Button
        Me.lblSyncStatus = New System.Windows.Forms.Label
        Me.txtServerIp = New System.Windows.Forms.TextBox
        Me.txtVoucherDate = New System.Windows.Forms.DateTimePicker
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbSyncType = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtVoucherNumber = New System.Windows.Forms.TextBox
        Me.lblEnterVoucherNumber = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(105, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Tally Server IP : "
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(4, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(232, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Select Voucher Type For Synchronize : "
        '
        'lvVoucherType
        '
        Me.lvVoucherType.FormattingEnabled = True
        Me.lvVoucherType.Location = New System.Drawing.Point(6, 91)
        Me.lvVoucherType.Name = "lvVoucherType"
        Me.lvVoucherType.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lvVoucherType.Size = New System.Drawing.Size(520, 95)
        Me.lvVoucherType.TabIndex = 2
        '
        'btSync
        '
        Me.btSync.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btSync.Location = New System.Drawing.Point(228, 232)
        Me.btSync.Name = "btSync"
        Me.btSync.Size = New System.Drawing.Size(298, 31)
        Me.btSync.TabIndex = 3
        Me.btSync.Text = "Start Sync"
        Me.btSync.UseVisualStyleBackColor = True
        '
        'lblSyncStatus
        '
        Me.lblSyncStatus.AutoSize = True
        Me.lblSyncStatus.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSyncStatus.Location = New System.Drawing.Point(5, 213)
        Me.lblSyncStatus.Name = "lblSyncStatus"
        Me.lblSyncStatus.Size = New System.Drawing.Size(88, 13)
        Me.lblSyncStatus.TabIndex = 4
        Me.lblSyncStatus.Text = "Sync Status : "
        '
        'txtServerIp
        '
        Me.txtServerIp.Enabled = False
        Me.txtServerIp.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServerIp.Location = New System.Drawing.Point(114, 8)
        Me.txtServerIp.Name = "txtServerIp"
        Me.txtServerIp.Size = New System.Drawing.Size(411, 21)
        Me.txtServerIp.TabIndex = 5
        Me.txtServerIp.Text = "127.0.0.1:9000"
        '
        'txtVoucherDate
        '
        Me.txtVoucherDate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVoucherDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.txtVoucherDate.Location = New System.Drawing.Point(112, 34)
        Me.txtVoucherDate.Name = "txtVoucherDate"
        Me.txtVoucherDate.Size = New System.Drawing.Size(414, 21)
        Me.txtVoucherDate.TabIndex = 65
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 38)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(86, 13)
        Me.Label3.TabIndex = 66
        Me.Label3.Text = "Select Date : "
        '
        'cmbSyncType
        '
        Me.cmbSyncType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSyncType.FormattingEnabled = True
        Me.cmbSyncType.ItemHeight = 13
        Me.cmbSyncType.Items.AddRange(New Object() {"NEW", "ALL", "MANUAL"})
        Me.cmbSyncType.Location = New System.Drawing.Point(117, 237)
        Me.cmbSyncType.Name = "cmbSyncType"
        Me.cmbSyncType.Size = New System.Drawing.Size(103, 21)
        Me.cmbSyncType.TabIndex = 67
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(5, 241)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 13)
        Me.Label4.TabIndex = 68
        Me.Label4.Text = "Sync Vouchers : "
        '
        'txtVoucherNumber
        '
        Me.txtVoucherNumber.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVoucherNumber.Location = New System.Drawing.Point(248, 191)
        Me.txtVoucherNumber.Name = "txtVoucherNumber"
        Me.txtVoucherNumber.Size = New System.Drawing.Size(276, 21)
        Me.txtVoucherNumber.TabIndex = 69
        Me.txtVoucherNumber.Visible = False
        '
        'lblEnterVoucherNumber
        '
        Me.lblEnterVoucherNumber.AutoSize = True
        Me.lblEnterVoucherNumber.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnterVoucherNumber.Location = New System.Drawing.Point(5, 193)
        Me.lblEnterVoucherNumber.Name = "lblEnterVoucherNumber"
        Me.lblEnterVoucherNumber.Size = New System.Drawing.Size(242, 13)
        Me.lblEnterVoucherNumber.TabIndex = 70
        Me.lblEnterVoucherNumber.Text = "Enter Voucher Number For Single Sync : "
        Me.lblEnterVoucherNumber.Visible = False
        '
        'frmTallyShrink
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(531, 271)
        Me.Controls.Add(Me.lblEnterVoucherNumber)
        Me.Controls.Add(Me.txtVoucherNumber)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbSyncType)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtVoucherDate)
        Me.Controls.Add(Me.txtServerIp)
        Me.Controls.Add(Me.lblSyncStatus)
        Me.Controls.Add(Me.btSync)
        Me.Controls.Add(Me.lvVoucherType)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmTallyShrink"
        Me.Tag = "Sample Data"
        Me.Text = " Tally Sync Program"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lvVoucherType As System.Windows.Forms.ListBox
    Friend WithEvents btSync As System.Windows.Forms.Button
    Friend WithEvents lblSyncStatus As System.Windows.Forms.Label
    Friend WithEvents txtServerIp As System.Windows.Forms.TextBox
    Friend WithEvents txtVoucherDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbSyncType As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtVoucherNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblEnterVoucherNumber As System.Windows.Forms.Label

End Class
