<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTallyVoucher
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTallyVoucher))
        Me.txtPaidTo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtNarration = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblEnterUser = New System.Windows.Forms.Label()
        Me.txtFromUser = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.txtToUser = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtOutput = New System.Windows.Forms.TextBox()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.SuspendLayout()
        Me.txtPaidTo.Location = New System.Drawing.Point(72, 88)
        Me.txtPaidTo.Name = "txtPaidTo"
        Me.txtPaidTo.ReadOnly = True
        Me.txtPaidTo.Size = New System.Drawing.Size(100, 20)
        Me.txtPaidTo.TabIndex = 3
        Me.txtPaidTo.Text = "Sample Traders"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 91)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Debtor"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 124)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Narration"
        Me.txtNarration.Location = New System.Drawing.Point(72, 121)
        Me.txtNarration.Name = "txtNarration"
        Me.txtNarration.Size = New System.Drawing.Size(100, 20)
        Me.txtNarration.TabIndex = 4
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(178, 88)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(94, 53)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Post Sales Voucher"
        Me.Button1.UseVisualStyleBackColor = True
        Me.lblEnterUser.AutoSize = True
        Me.lblEnterUser.Location = New System.Drawing.Point(12, 15)
        Me.lblEnterUser.Name = "lblEnterUser"
        Me.lblEnterUser.Size = New System.Drawing.Size(55, 13)
        Me.lblEnterUser.TabIndex = 8
        Me.lblEnterUser.Text = "From User"
        Me.txtFromUser.Location = New System.Drawing.Point(72, 12)
        Me.txtFromUser.Name = "txtFromUser"
        Me.txtFromUser.Size = New System.Drawing.Size(100, 20)
        Me.txtFromUser.TabIndex = 0
        Me.Button2.Location = New System.Drawing.Point(178, 41)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(94, 23)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Connect"
        Me.Button2.UseVisualStyleBackColor = True
        Me.txtToUser.Location = New System.Drawing.Point(72, 41)
        Me.txtToUser.Name = "txtToUser"
        Me.txtToUser.Size = New System.Drawing.Size(100, 20)
        Me.txtToUser.TabIndex = 1
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 44)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "To User"
        Me.txtOutput.Location = New System.Drawing.Point(12, 156)
        Me.txtOutput.Multiline = True
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.Size = New System.Drawing.Size(260, 78)
        Me.txtOutput.TabIndex = 13
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "TallyTweet"
        Me.NotifyIcon1.Visible = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 246)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.txtToUser)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.txtFromUser)
        Me.Controls.Add(Me.lblEnterUser)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtNarration)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtPaidTo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmTallyVoucher"
        Me.Text = "Tally Tweet Voucher Form"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtPaidTo As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNarration As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblEnterUser As System.Windows.Forms.Label
    Friend WithEvents txtFromUser As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents txtToUser As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtOutput As System.Windows.Forms.TextBox
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
End Class
