Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit


''' <summary>
''' Jobs of the Tally company window that end in a message box or a file dialog: the settings panel
''' against the web API, the proof image saved, alter invoice, the voucher from the local API.
''' Dialogs are answered by a timer that runs inside their modal loop.
''' </summary>
Public Class TallyJobsTests
    Implements IClassFixture(Of ApiFixture), IDisposable

    Private Const Co As String = "et100001", Partner As String = "et100002"
    Private ReadOnly api As ApiFixture, frm As ElmeTro.FrmTally
    Private WithEvents answer As New Timer With {.Interval = 150}
    Private fileName As String = ""
    Private ReadOnly said As New List(Of String)

    Public Sub New(ByVal api As ApiFixture)
        Me.api = api
        ElmeTro.ObjConMod.ApiUrl = api.Url
        ElmeTro.ObjConMod.GlobleEMail = "demo@example.com" : ElmeTro.ObjConMod.GloblePass = "demo123"
        ElmeTro.MainModule.OpenLocalDatabase()
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(ElmeTro.MainModule._RegPath).Close()
        ApiFixture.AddPartner(Co, Partner, "Partner Stores")
        frm = New ElmeTro.FrmTally()
        frm.txtUserID.Text = Co : frm.txtIpAdd.Text = "127.0.0.1" : frm.txtPort.Text = "9" : frm.CmbCompany.Text = "Demo Traders"
        answer.Start()
    End Sub

    ''' <summary>Notes the text of each message box (Mono's MessageBoxForm keeps it in msgbox_text) and clicks Yes/OK (or Open/Save after typing fileName) on any dialog the window opened.</summary>
    Private Sub answer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If Not f.Modal Then Continue For
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            If text IsNot Nothing Then said.Add(CStr(text.GetValue(f)))
            Dim all As List(Of Control) = Flatten(f)
            For Each c As ComboBox In all.OfType(Of ComboBox)().Where(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown)
                c.Text = fileName
            Next
            Dim ok As Button = all.OfType(Of Button)().FirstOrDefault(Function(b) {"Yes", "OK", "Open", "Save"}.Contains(b.Text.Replace("&", "")))
            If ok IsNot Nothing Then ok.PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        answer.Stop()
        answer.Dispose()
    End Sub

    Private Shared Function Flatten(ByVal parent As Control) As List(Of Control)
        Dim list As New List(Of Control)
        For Each c As Control In parent.Controls
            list.Add(c)
            list.AddRange(Flatten(c))
        Next
        Return list
    End Function

    Private Shared Function Run(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    <Fact>
    Public Sub SettingsPanelUpdatesCompanyNameMobileNoAndStopFlags()
        Run(frm, "Button14_Click", frm.Button14, EventArgs.Empty)
        Assert.Equal("Demo Traders", frm.txtCompName.Text)
        frm.txtCompName.Text = "Demo Traders Two"
        Run(frm, "btUpdateCompName_Click", frm.btUpdateCompName, EventArgs.Empty)
        Assert.Equal("Demo Traders Two", frm.lblCmpName.Text)
        frm.cmbISDCode.SelectedIndex = 0 : frm.TxtMobileNo.Text = "9811122233"
        Run(frm, "Button16_Click", frm.Button16, EventArgs.Empty)
        Assert.Contains("+919811122233", File.ReadAllText(Path.Combine(api.Folder, "data.json")))
        frm.ChkStopPaymentVoucher.Checked = Not frm.ChkStopPaymentVoucher.Checked
        frm.chkStopSalesVoucher.Checked = Not frm.chkStopSalesVoucher.Checked
        Dim key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(ElmeTro.MainModule._RegPath)
        Assert.Equal(CStr(frm.ChkStopPaymentVoucher.Checked), CStr(key.GetValue(Co & "fpv")))
        Assert.Equal(CStr(frm.chkStopSalesVoucher.Checked), CStr(key.GetValue(Co & "fsv")))
    End Sub

    <Fact>
    Public Sub TallyServerTestIsRefusedAndTheUpdateGoesToTheWebApi()
        Run(frm, "Button14_Click", frm.Button14, EventArgs.Empty)
        frm.txtNewIp.Text = "127.0.0.2" : frm.txtNewPort.Text = "9001"
        Run(frm, "Button12_Click", frm.Button12, EventArgs.Empty)
        Assert.Equal("Retry", frm.Button12.Text)
        Assert.False(frm.btTallyServerUpdate.Enabled)
        Run(frm, "btTallyServerUpdate_Click", frm.btTallyServerUpdate, EventArgs.Empty)
        Assert.Contains("127.0.0.2:9001", File.ReadAllText(Path.Combine(api.Folder, "data.json")))
    End Sub

    <Fact>
    Public Sub InviteWithTheBoxEmptiedAndLeftAsksTheWebApiNothing()
        frm.txtAccID.Text = ""
        Run(frm, "txtAccID_LostFocus", frm.txtAccID, EventArgs.Empty)
        Run(frm, "btVerify_Click", frm.btVerify, EventArgs.Empty)
        Assert.Empty(said)
        Assert.NotEqual("Retry", frm.btVerify.Text)
    End Sub
    <Fact>
    Public Sub ProofImageIsSavedToTheChosenFile()
        fileName = Path.Combine(api.Folder, "proof.png")
        frm.picProof.Image = New Drawing.Bitmap(12, 8)
        Run(frm, "Button22_Click_1", frm.Button22, EventArgs.Empty)
        Assert.True(File.Exists(fileName))
    End Sub

    <Fact>
    Public Sub AlterInvoiceOpensTheInvoiceEditorWhichEndsInItsTallyMessage()
        frm.btAlterInvoice.Tag = "http://127.0.0.1:9/trust/"
        Try
            Run(frm, "btAlterInvoice_Click", frm.btAlterInvoice, EventArgs.Empty)
            Assert.Contains("Please Check Tally Server", said)
        Finally
            For Each editor As Form In Application.OpenForms.OfType(Of ElmeTro.FrmNewInvoice)().ToArray()
                editor.Close()
            Next
        End Try
    End Sub

    <Fact>
    Public Sub StatementFromThePartnerIsShownInTheGrid()
        Dim xml As String = "<ENVELOPE><DSPVCHDATE>1-Apr-24</DSPVCHDATE><DSPVCHLEDACCOUNT>Cash</DSPVCHLEDACCOUNT><DSPVCHTYPE>Rcpt</DSPVCHTYPE><DSPVCHDRAMT>-1500</DSPVCHDRAMT><DSPVCHCRAMT></DSPVCHCRAMT><DSPVCHLEDBALANCE>-1500</DSPVCHLEDBALANCE><DSPEXPLVCHNUMBER>R1</DSPEXPLVCHNUMBER></ENVELOPE>"
        Dim inbox As String = Path.Combine(ElmeTro.ObjConMod.LocalFolder, ElmeTro.ObjConMod.FileNameEncode(Co) & "VoucherInbox.txt")
        File.Delete(inbox)
        File.Delete(Path.Combine(ElmeTro.ObjConMod.LocalFolder, ElmeTro.ObjConMod.FileNameEncode(Co) & "notification.txt"))
        Dim main As New ElmeTro.MainMDIForm() ' the company tree that the window marks
        Dim json As String = "{""msgid"":""st" & Guid.NewGuid().ToString("N") & """,""vtype"":""statement"",""period"":""1-Apr-2024 to 30-Apr-2024"",""detail"":""" & Uri.EscapeDataString(xml) & """,""fromuser"":""" & Partner & """}"
        Dim msg As New agsXMPP.protocol.client.Message(New agsXMPP.Jid(Co & "@localhost"), agsXMPP.protocol.client.MessageType.chat, ElmeTro.ObjConMod.EncryptWithKey(json, "YOUR_ENCRYPTION_KEY"))
        msg.From = New agsXMPP.Jid(Partner & "@localhost/x") : msg.Id = Guid.NewGuid().ToString("N")
        Run(frm, "ManageMessage", Nothing, msg)
        Application.DoEvents()
        Dim created As IntPtr = frm.LvNotification.Handle
        frm.LvNotification.Items(0).Selected = True
        Run(frm, "NotificationClick")
        Assert.Equal("Cash", frm.gvAccountStatement.Cell(1, 2).Text)
        Assert.Equal("1500.00 Dr", frm.gvAccountStatement.Cell(1, 6).Text)
        ' A statement is no voucher: the voucher inbox's file does not take it.
        Assert.False(File.Exists(inbox) AndAlso File.ReadAllText(inbox).Trim() <> "")
    End Sub

    <Fact>
    Public Sub LocalApiVoucherIsReadWithTheKeyItsApiKeyWasMadeWith()
        Dim apikey As String = ElmeTro.ObjConMod.EncryptWithKey(Co & "#" & Partner & "#" & ElmeTro.ObjConMod.GetHDSno(), ElmeTro.ObjConMod.encKey)
        Dim json = Newtonsoft.Json.Linq.JObject.Parse("{""id"":""q9z"",""vtype"":""Payment"",""from"":""" & Co & """,""to"":""" & Partner & """,""apikey"":""" & apikey & """,""partyname"":""Partner Stores"",""amount"":""750""}")
        Dim sent As Boolean = True
        frm.PostVoucherFromSocket(json, sent, True)
        Dim message As String = CStr(GetType(ElmeTro.FrmTally).GetField("outMessage", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm))
        Assert.False(sent)
        Assert.Contains("""msgid"": """ & Co & Partner & "q9z""", message)
        Assert.Contains(Co & "#" & Partner & "#", message)
    End Sub
End Class
