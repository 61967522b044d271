' Registers a company with the web API through a single form. Load binds the country list and the
' company list, then sets _FrmLoad so that picking a country or state fills the next list.
' CmbSoftware switches which source panel is visible. That panel's check (Button1, Button4,
' Button6 or a PnlBusy company pick) enables BtnSubmit. BtnSubmit validates the fields, posts an
' encrypted JSON request and, on "OK", hands the company to ObjConMod.AddOnlineCompany and closes.
' Button2 rewrites the "User TDL" block of tally.ini, and the chkCustomAccID panel checks a custom
' id before it is copied into txtActvCode.
Imports System.Xml
Public Class RsCompany
    ''' <summary>
    ''' One shared LibMain instance serves every list lookup, name check and input cleanup on the
    ''' form.
    ''' </summary>
    Private objMain As New LibMain
    ''' <summary>
    ''' The constructor overwrites both initial values with its arguments. The name check and the
    ''' country, state and city lookups use these fields, while the register JSON reads the
    ''' ObjConMod globals directly.
    ''' </summary>
    Private _UserEmail As String = ObjConMod.GlobleEMail
    Private _Password As String = ObjConMod.GloblePass
    ''' <summary>
    ''' Set only after both lists load without an exception. Binding a DataSource raises
    ''' SelectedIndexChanged, so until then the country and state handlers do nothing. If Load
    ''' fails, the cascade stays off for the life of the form.
    ''' </summary>
    Private _FrmLoad As Boolean = False
    ''' <summary>
    ''' Holds the rows returned for the PnlBusy path. TxtName_SelectedIndexChanged finds a row by
    ''' CompanyCode and reads its address from column 2.
    ''' </summary>
    Dim dtCompanyList As New DataTable("dtCompanyList")
    Private Sub RsCompany_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The control with TabIndex 1 keeps its own Enter and Tab handling. Its Enter then reaches
        ' the KeyPress handler below instead.
        If Me.ActiveControl.TabIndex = 1 Then Exit Sub
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
            ' Suppressing the key press stops RsCompany_KeyPress from also sending a Tab, which
            ' would otherwise move focus two controls for one Enter.
            e.SuppressKeyPress = True
            Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
        End If
    End Sub

    Private Sub RsCompany_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            ' Only reached when KeyDown did not suppress the key, for example while the TabIndex 1
            ' control is active.
            SendKeys.Send(vbTab)
        End If
    End Sub

    Private Sub RsCompany_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Countries must be bound before _FrmLoad is set, so the cascade does not run on the
            ' initial binding.
            FillCountry()
            FillCompany()
            _FrmLoad = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub New(ByVal _ReqUser As String, ByVal _ReqPass As String)
        InitializeComponent()
        _UserEmail = _ReqUser
        _Password = _ReqPass
    End Sub

    Private Sub FillCountry()
        ' DataSource is assigned before DisplayMember and ValueMember, and _FrmLoad keeps the
        ' selection events raised meanwhile from calling FillState.
        Me.CmbCountry.DataSource = objMain.fillCountry(Me._UserEmail, Me._Password)
        Me.CmbCountry.DisplayMember = "CountryName"
        Me.CmbCountry.ValueMember = "CountryCode"
    End Sub

    ''' <summary>
    ''' Chooses the company source by which panel is showing. The PnlBusy path loads a table from
    ''' the connection fields and forces a pick from the list. Otherwise the IP and port are
    ''' required, and the names from fillcompany serve as both display text and value.
    ''' </summary>
    Private Sub FillCompany()
        ' An exception is shown. On the Busy path the previous table has already been cleared
        ' by then.
        Try
            If PnlBusy.Visible = True Then
                Me.dtCompanyList.Clear()
                ' The returned table replaces the field, so later lookups in
                ' TxtName_SelectedIndexChanged search this new table.
                Me.dtCompanyList = objMain.fillcompanyBusy(txtBusyAppPath.Text, txtBusyDataPath.Text, Me.CmbDataType.Text, txtServerUserBusy.Text, txtServerPwdBusy.Text, Me.cmbBusyVersion.Text, Me.txtServerIpBusy.Text)
                Me.TxtName.DataSource = dtCompanyList
                Me.TxtName.DisplayMember = "CompanyName"
                Me.TxtName.ValueMember = "CompanyCode"
                ' DropDownList allows only listed companies, so SelectedValue always carries a
                ' CompanyCode for softPath in BtnSubmit_Click.
                Me.TxtName.DropDownStyle = ComboBoxStyle.DropDownList
                ' Stays disabled until TxtName_SelectedIndexChanged finds the picked code in
                ' dtCompanyList.
                Me.BtnSubmit.Enabled = False
            Else
                ' Or evaluates both sides; either empty box stops the load before any request is
                ' made.
                If TxtIp.Text = "" Or txtPort.Text = "" Then
                    MsgBox("Please enter Tally Server Ip address and Port No.")
                    Exit Sub
                End If
                Me.TxtName.DataSource = objMain.fillcompany(TxtIp.Text, txtPort.Text)
                ' "$Name" is the column name used in the table returned by fillcompany.
                Me.TxtName.DisplayMember = "$Name"
                Me.TxtName.ValueMember = "$Name"
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub FillState(ByVal _CountryCode As String)
        Me.CmbState.DataSource = objMain.fillState(Me._UserEmail, Me._Password, _CountryCode)
        Me.CmbState.DisplayMember = "StateName"
        Me.CmbState.ValueMember = "StateCode"
    End Sub

    Private Sub FillCity(ByVal _StateCode As String)
        Me.CmbCity.DataSource = objMain.fillCity(Me._UserEmail, Me._Password, _StateCode)
        Me.CmbCity.DisplayMember = "CityName"
        Me.CmbCity.ValueMember = "CityCode"
    End Sub

    Private Sub CmbCountry_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbCountry.SelectedIndexChanged
        ' Selecting a country reloads states, which in turn reloads cities through CmbState's
        ' handler.
        If _FrmLoad Then FillState(CmbCountry.SelectedValue.ToString)
    End Sub

    Private Sub CmbState_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbState.SelectedIndexChanged
        If _FrmLoad Then FillCity(CmbState.SelectedValue.ToString)
    End Sub

    ''' <summary>
    ''' Returns True only when every character is a letter or a digit, by Char's rules, which
    ''' include non-ASCII letters. For example "ab12" gives True and "*ab" gives False. An empty
    ''' string skips the loop and gives True. A Nothing argument throws on Length and is caught as
    ''' False. With no As clause, the Boolean comes back as Object.
    ''' </summary>
    Public Function CheckForAlphaCharacters(ByVal StringToCheck As String)
        Try
            For i As Integer = 0 To StringToCheck.Length - 1
                If Char.IsLetter(StringToCheck(i)) = False AndAlso Char.IsNumber(StringToCheck(i)) = False Then
                    Return False
                End If
            Next
        Catch
            Return False
        End Try
        Return True
    End Function


    Private Sub TxtName_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles TxtName.DrawItem
        Try
            Dim drawText As String
            ' GetItemText applies DisplayMember, so bound rows draw as their company name rather
            ' than the row type. With no items, e.Index is -1, Items throws, and the empty Catch
            ' drops that paint.
            drawText = TxtName.GetItemText(TxtName.Items(e.Index))
            e.DrawBackground()
            Using brush As New SolidBrush(e.ForeColor)
                e.Graphics.DrawString(drawText, e.Font, brush, e.Bounds)
            End Using
            ' A tooltip with the full text is shown beside the selected item only when the
            ' SelectedItem text is longer than 42 characters. Any unselected item hides it.
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                If TxtName.SelectedItem.ToString.Length > 42 Then
                    ToolTip1.Show(drawText, TxtName, e.Bounds.Right, e.Bounds.Bottom)
                End If
            Else
                ToolTip1.Hide(TxtName)
            End If
            e.DrawFocusRectangle()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TxtName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtName.KeyDown
        ' Key code 13 is Enter. It moves focus straight to the address box.
        If e.KeyCode = 13 Then
            TxtAddress.Focus()
        End If
    End Sub
    Private Sub TxtAddress_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtAddress.KeyDown
        If e.KeyCode = 13 Then
            CmbCountry.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Runs a fixed chain of checks: id format, company name, unregistered name, country, state,
    ''' city, software, IP and activation code. The first failure shows its message and focuses the
    ''' field. Only when all pass is the request built, sent and, on "OK", registered locally before
    ''' the form closes.
    ''' </summary>
    Private Sub BtnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSubmit.Click
        Try
            ' And binds tighter than Or. The check rejects any code containing "@", and any code
            ' starting with "*" while chkCustomAccID is unchecked. For example "*abc" passes only
            ' after btChkIDOK has checked the box's id.
            If chkCustomAccID.Checked = False And txtActvCode.Text.Trim.StartsWith("*") Or txtActvCode.Text.Contains("@") Then
                MsgBox("Please enter valid id. Custom ID should be starts with '*' only and can not use '@' sign.")
                txtActvCode.Focus()
                Exit Sub
            End If

            ' ClearInject's result is used both for the emptiness test and for the name sent to
            ' checkName. checkName returning False leads to "Company already exist."
            If objMain.ClearInject(TxtName.Text) <> "" Then
                If objMain.checkName(Me._UserEmail, Me._Password, objMain.ClearInject(TxtName.Text)) Then
                    ' Country compares SelectedValue with 0, but state and city compare
                    ' SelectedIndex with 0. The first entry of the state and city lists therefore
                    ' counts as no selection.
                    If CmbCountry.SelectedValue <> 0 Then
                        If CmbState.SelectedIndex <> 0 Then
                            If CmbCity.SelectedIndex <> 0 Then
                                If objMain.ClearInject(CmbSoftware.Text) <> "" Then
                                    If objMain.ClearInject(TxtIp.Text) <> "" Then
                                        If objMain.ClearInject(txtActvCode.Text) <> "" Then
                                            ' Val reads the leading digits. "09876" gives 9876,
                                            ' which is greater than 0, and the leading "0" is
                                            ' refused. An empty box gives 0, skips this check and
                                            ' sends an empty mobileno.
                                            If Val(TxtMobileNo.Text) > 0 Then
                                                If TxtMobileNo.Text.StartsWith("0") Then
                                                    MsgBox("Mobile No couldnt start with 0. Enter without 0.")
                                                    Exit Sub
                                                End If
                                            End If

                                            Dim softPath As String = IIf(CmbSoftware.Text.ToLower = "busy", CmbDataType.Text & "þ" & cmbBusyVersion.Text & "þ" & txtBusyAppPath.Text & "þ" & txtBusyDataPath.Text & "þ" & txtServerIpBusy.Text & "þ" & txtServerUserBusy.Text & "þ" & txtServerPwdBusy.Text & "þ" & TxtName.SelectedValue, TxtIp.Text & ":" & txtPort.Text)
                                            ' The JSON is built by concatenation, so each
                                            ' free-text value passes through JsonText. The combo
                                            ' values and the local IP and MAC addresses are
                                            ' inserted as they are. "URL / HTTP Post" is sent as
                                            ' "URL" in both softtype and software. dsn and dsnid
                                            ' carry the URL and method when pnlUrl is visible,
                                            ' else the DSN name and UID. imei is always empty.
                                            MainModule.jsonString = "{""reqtype"":""register"",""userid"":""" & JsonText(ObjConMod.GlobleEMail) & """,""passwd"":""" & JsonText(ObjConMod.GloblePass) & """,""compname"":""" & JsonText(TxtName.Text.Trim) & """,""contactto"":""" & JsonText(TxtContactTo.Text) & """,""address"":""" & JsonText(TxtAddress.Text) & """,""emailid"":""" & JsonText(TxtEmail.Text) & """,""phoneno"":""" & JsonText(TxtPhNo.Text) & """,""mobileno"":""" & IIf(Val(TxtMobileNo.Text) > 0, JsonText(cmbISDCode.Text & TxtMobileNo.Text), "") & """,""website"":""" & JsonText(TxtWebsite.Text) & """,""countrycode"":""" & CmbCountry.SelectedValue & """,""statecode"":""" & CmbState.SelectedValue & """,""citycode"":""" & CmbCity.SelectedValue & """,""tinno"":""" & JsonText(TxtTinNo.Text) & """,""panno"":""" & JsonText(TxtPanNo.Text) & """,""stno"":""" & JsonText(TxtSTN.Text) & """,""softtype"":""" & IIf(CmbSoftware.Text = "URL / HTTP Post", "URL", CmbSoftware.Text) & """,""softpath"":""" & JsonText(softPath) & """,""isshare"":""" & IIf(ChkShare.Checked, "Y", "N") & """,""imei"":""" & "" & """,""ipaddress"":""" & objMain.GetIPAddress & """,""macaddress"":""" & objMain.getMacAddress & """,""actvcode"":""" & JsonText(txtActvCode.Text.ToLower) & """,""software"":""" & IIf(CmbSoftware.Text = "URL / HTTP Post", "URL", CmbSoftware.Text) & """,""dsn"":""" & JsonText(If(pnlUrl.Visible = True, txtUrl.Text, txtDsnName.Text)) & """,""dsnid"":""" & JsonText(If(pnlUrl.Visible = True, cmbMethod.Text, txtDsnUID.Text)) & """,""dsnpwd"":""" & JsonText(txtDSNPwd.Text) & """,""frmbooksdate"":""" & JsonText(txtBooksFrom.Text) & """}"
                                            ' The request is encrypted, and the reply is decrypted
                                            ' with the same key before parsing. A send, decrypt or
                                            ' parse failure falls into the Catch, which shows it,
                                            ' and the dialog stays open.
                                            MainModule.result_post = MainModule.objMaster.SendRequest(ObjConMod.EncryptWithKey(MainModule.jsonString, "YOUR_ENCRYPTION_KEY"))
                                            MainModule.readingJson = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(MainModule.result_post, "YOUR_ENCRYPTION_KEY"))
                                            ' The response token's text includes JSON quotes, so
                                            ' they are stripped before comparing. Any value other
                                            ' than "OK" is shown to the user as the reason.
                                            If Replace(MainModule.readingJson.Item("response").ToString, """", "") = "OK" Then
                                                MsgBox("Congratulations ! Company activated for transaction successful.")

                                                ' The server's reqno, lowercased, becomes the
                                                ' company's id in AddOnlineCompany.
                                                Dim _reqNo As String = Replace(MainModule.readingJson.Item("reqno").ToString, """", "").ToLower
                                                Dim _compName As String = TxtName.Text
                                                Dim _UrlPort As String = softPath ' what the web API keeps for the company
                                                ' The date argument is the first day of the current
                                                ' month: six digits of year and month followed by
                                                ' "01". This call passes the form's _Password field,
                                                ' not the global password used in the JSON.
                                                ObjConMod.AddOnlineCompany(_reqNo, _compName, _UrlPort, MainMDIForm.TvCompany, Me, False, 5, "Y", "Y", IIf(CmbSoftware.Text = "URL / HTTP Post", "URL", CmbSoftware.Text), IIf(pnlUrl.Visible = True, txtUrl.Text, txtDsnName.Text), IIf(pnlUrl.Visible = True, cmbMethod.Text, txtDsnUID.Text), txtDSNPwd.Text, txtBooksFrom.Text, Format(Date.Now, "yyyyMM") + "01", _Password, "N", "N", "", "")
                                                ' The form closes only here. Every failure above
                                                ' leaves it open with its entries intact.
                                                Me.Close()

                                            Else
                                                MessageBox.Show(Replace(MainModule.readingJson.Item("response").ToString, """", ""))
                                            End If
                                        Else
                                            MessageBox.Show("Please Enter Activation Code.")
                                            txtActvCode.Focus()
                                        End If
                                    Else
                                        MessageBox.Show("Please Enter Ip Address and Port No.")
                                    End If
                                Else
                                    MessageBox.Show("Please Select Accounting Software.")
                                    CmbSoftware.Focus()
                                End If
                            Else
                                MessageBox.Show("Please Select City Name.")
                                CmbCity.Focus()
                            End If
                        Else
                            MessageBox.Show("Please Select State Name.")
                            CmbState.Focus()
                        End If

                    Else
                        MessageBox.Show("Please Select Country.")
                        CmbCountry.Focus()
                    End If
                Else
                    MessageBox.Show("Company already exist.")
                End If
            Else
                MessageBox.Show("Please Enter Company Name.")
                TxtName.Focus()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Splits UrlPort at ":" into host and port, using port 9000 when none is given. It then adds
    ''' an id and name row to ObjConMod.DtOnlineCompany and a node named by the id under the first
    ''' root of tv, and opens a filled, docked FrmTally. If FrmSource is not itself an MDI
    ''' container, the FrmTally goes to FrmSource's MDI parent.
    ''' </summary>
    Public Sub AdNewNodeCompany(ByVal UserID As String, ByVal CompanyName As String, ByVal UrlPort As String, ByRef tv As TreeView, ByRef FrmSource As Form)
        Try
            Dim aray As String() = UrlPort.ToString.Split(":")
            Dim _port As Integer = 0
            If aray.Length = 0 Then
                UrlPort = "127.0.0.1"
                _port = 9000
            ElseIf aray.Length = 1 Then
                UrlPort = aray(0)
                _port = 9000
            Else
                UrlPort = aray(0)
                ' The port text converts implicitly to Integer. A non-numeric port throws, and the
                ' empty Catch ends the method before any row or node is added.
                _port = aray(1)
            End If
            Dim newRow As DataRow = ObjConMod.DtOnlineCompany.NewRow
            newRow(0) = UserID
            newRow(1) = CompanyName
            ' The row and tree node are added before the form is built. A later exception leaves
            ' them in place with no FrmTally shown.
            ObjConMod.DtOnlineCompany.Rows.Add(newRow)
            Dim newComp As New TreeNode
            newComp.Name = UserID
            newComp.Text = CompanyName
            newComp.Tag = CompanyName
            tv.Nodes(0).Nodes.Add(newComp)
            tv.ExpandAll()
            Dim frmCompany As New FrmTally
            ' The form's Name is the id, matching the tree node's Name.
            frmCompany.Name = UserID
            If FrmSource.IsMdiContainer Then
                frmCompany.MdiParent = FrmSource
            Else
                frmCompany.MdiParent = FrmSource.MdiParent
            End If

            frmCompany.txtUserID.Text = UserID
            frmCompany.txtPwd.Text = ObjConMod.GloblePass
            frmCompany.txtIpAdd.Text = UrlPort
            frmCompany.txtPort.Text = _port
            frmCompany.CmbCompany.Text = CompanyName
            frmCompany.Dock = System.Windows.Forms.DockStyle.Fill
            frmCompany.Show()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Only Backspace (8) and the digits '0' to '9' (48 to 57) are let through as typed keys,
    ''' which CInt in Button1_Click relies on.
    ''' </summary>
    Private Sub txtPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress
        If Asc(e.KeyChar) <> 8 Then
            If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                e.Handled = True
            End If
        End If
    End Sub
    Private Sub TxtPhNo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtPhNo.KeyPress
        ' Same filter as txtPort: typed characters other than digits and Backspace, Enter
        ' included, are discarded.
        If Asc(e.KeyChar) <> 8 Then
            If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                e.Handled = True
            End If
        End If
    End Sub
    Private Sub TxtIp_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtIp.KeyPress
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim _dt As New DataTable("dtCompany")
        Dim _Filter = ""
        If CmbSoftware.Text = "Busy" Then
            If Me.TxtIp.Text.Trim.Length >= 7 Then
                pnlTally.Enabled = False
                BtnSubmit.Enabled = True
            Else
                MsgBox("Please enter valid IP.")
            End If
        Else
            ' The port goes through Val before CInt, so an empty box becomes port 0 rather than an
            ' exception.
            If ObjConMod.PullData("", "Company", TxtIp.Text, "$Name,$CountryName,$StateName,$Address,$MobileNumbers,$PhoneNumbers,$Email,$BooksFrom", "$Name=" + Chr(34) + ObjConMod.ConverToEncode(TxtName.Text) + Chr(34) + "", _dt, _Filter, "", "", CInt(Val(txtPort.Text)), "") = False Then
                MsgBox("Please check tally. Tally and Company should be open.")
                TxtName.Focus()
                BtnSubmit.Enabled = False
                Button1.Text = "Retry"
            Else
                If _dt.Rows.Count = 0 Then
                    MsgBox("Please check tally. Tally and Company should be open.")
                    Button1.Text = "Retry"
                    BtnSubmit.Enabled = False
                    TxtName.Focus()
                Else
                    ' Column indexes follow the order of the requested field list: 1 is
                    ' $CountryName, 2 $StateName, 3 $Address, 4 $MobileNumbers, 5 $PhoneNumbers, 6
                    ' $Email and 7 $BooksFrom.
                    TxtAddress.Text = _dt.Rows(0).Item(3).ToString
                    ' Country is set before state. When the text matches an item, the country
                    ' change reloads the state list through FillState, and only then can the state
                    ' text find its item. City is not filled here.
                    CmbCountry.Text = _dt.Rows(0).Item(1).ToString
                    CmbState.Text = _dt.Rows(0).Item(2).ToString
                    TxtPhNo.Text = _dt.Rows(0).Item(5).ToString
                    TxtMobileNo.Text = _dt.Rows(0).Item(4).ToString
                    TxtEmail.Text = _dt.Rows(0).Item(6).ToString
                    txtBooksFrom.Text = _dt.Rows(0).Item(7).ToString
                    ' Books-from is locked once it comes from the source, so the registered value
                    ' matches it.
                    txtBooksFrom.Enabled = False
                    Button1.Text = "OK"
                    BtnSubmit.Enabled = True
                End If
            End If
        End If


    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' Hides instead of closing, so the instance and its entries remain. Only a successful
        ' submit calls Close.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Adds the module's TDL entries to tally.ini in the chosen folder and writes the six TDL files
    ''' from resources. It refuses while a process named "tally" runs, since the ini is rewritten in
    ''' place. On success it hides the configuration panels and enables Button1 for the company
    ''' check.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            If ObjConMod.IsProcessRunning("tally") = True Then
                MsgBox("Tally is Running. Please close tally first.")
                Exit Sub
            End If
            If txtFilePath.Text <> "" Then
                Dim root As String = txtFilePath.Text
                Dim dir As New System.IO.DirectoryInfo(root)
                Dim sourcePath As String = txtFilePath.Text + "\tally.ini"
                If System.IO.File.Exists(sourcePath) Then
                    ' Eight slots, 0 to 7. Slot 7 stays Nothing, which VB compares equal to "", so
                    ' it is skipped below and every written entry ends with CR LF. Slot 0 must
                    ' stay "User TDL=Yes" because BlankEntriesAlreadyInFile never clears it.
                    Dim ArrayReplace(7) As String
                    ArrayReplace(0) = "User TDL=Yes"
                    ArrayReplace(1) = "tdl=" & Me.txtFilePath.Text & "\filtered-vouchers.txt"
                    ArrayReplace(2) = "tdl=" & Me.txtFilePath.Text & "\partyvch.txt"
                    ArrayReplace(3) = "tdl=" & Me.txtFilePath.Text & "\VchHavingSpecificGuid.txt"
                    ArrayReplace(4) = "tdl=" & Me.txtFilePath.Text & "\VchOfSpecificLedgerAll.txt"
                    ArrayReplace(5) = "tdl=" & Me.txtFilePath.Text & "\ElmeTroAllVoucher.txt"
                    ArrayReplace(6) = "tdl=" & Me.txtFilePath.Text & "\ElmeTroAllBatch.txt"
                    ' Entries already present in the ini are blanked, so they are not written
                    ' twice.
                    BlankEntriesAlreadyInFile(ArrayReplace, sourcePath)
                    'open the streams to read the file by line.
                    Dim readStream As New IO.StreamReader(sourcePath)
                    Dim WriteString As String = ""
                    Dim lineread As String = ""

                    ' Each line is split at "=". A line whose key is "USER TDL" is replaced by
                    ' every non-blank slot, each followed by CR LF. All other lines, including
                    ' existing "tdl=" lines, are copied unchanged. With no "User TDL" line, no tdl
                    ' entries are added. For example, if partyvch's line already exists, slot 2 is
                    ' blank and that line survives as an ordinary copy.
                    While readStream.Peek() <> -1
                        lineread = readStream.ReadLine

                        Dim arr As String() = lineread.Split("=")
                        If Trim(arr(0).ToUpper) = "USER TDL" Then
                            For i As Integer = 0 To ArrayReplace.Length - 1
                                If i <> ArrayReplace.Length - 1 Then
                                    If ArrayReplace(i) <> "" Then
                                        WriteString += ArrayReplace(i) + Chr(13) + Chr(10)
                                    End If
                                Else
                                    If ArrayReplace(i) <> "" Then
                                        WriteString += ArrayReplace(i)
                                    End If
                                End If
                            Next
                        Else
                            WriteString += lineread + Chr(13) + Chr(10)
                        End If
                    End While

                    ' The reader must be closed before the file can be deleted and recreated.
                    readStream.Close()
                    If System.IO.File.Exists(sourcePath) Then
                        System.IO.File.Delete(sourcePath)
                    End If
                    ' Append mode is harmless here, since the file was just deleted and starts
                    ' empty.
                    Dim writer As New System.IO.StreamWriter(sourcePath, True)
                    writer.Write(WriteString)
                    writer.Close()
                    ' Each TDL file is overwritten with its resource text on every run, whether or
                    ' not its ini entry already existed.
                    Dim wr1 As New IO.StreamWriter(txtFilePath.Text + "\filtered-vouchers.txt")
                    wr1.Write(My.Resources.filtered_vouchers)
                    wr1.Close()
                    Dim wr2 As New IO.StreamWriter(txtFilePath.Text + "\partyvch.txt")
                    wr2.Write(My.Resources.partyvch)
                    wr2.Close()
                    Dim wr3 As New IO.StreamWriter(txtFilePath.Text + "\VchHavingSpecificGuid.txt")
                    wr3.Write(My.Resources.VchHavingSpecificGuid)
                    wr3.Close()
                    Dim wr4 As New IO.StreamWriter(txtFilePath.Text + "\VchOfSpecificLedgerAll.txt")
                    wr4.Write(My.Resources.VchOfSpecificLedgerAll)
                    wr4.Close()
                    Dim wr5 As New IO.StreamWriter(txtFilePath.Text + "\ElmeTroAllVoucher.txt")
                    wr5.Write(My.Resources.ElmeTroAllVoucher)
                    wr5.Close()
                    Dim wr6 As New IO.StreamWriter(txtFilePath.Text + "\ElmeTroAllBatch.txt")
                    wr6.Write(My.Resources.ElmeTroAllBatch)
                    wr6.Close()
                    MsgBox("Tally installation path has been saved." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "Before proceeding next step..." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "Start Tally and Open the Company which you want to register with ElmeTro", , _Company)
                    grpConfigure.Visible = False
                    pnlConfig.Visible = False
                    Button1.Enabled = True
                    TxtName.Focus()
                Else
                    MsgBox("Invalid Path!", , _Company)
                End If
            Else
                MsgBox("Choose Path!", , _Company)
            End If
        Catch ex As Exception
            ' Any exception, including a file access error, shows the same "Choose Path!" text as
            ' an empty path.
            MsgBox("Choose Path!", , _Company)
        End Try
    End Sub
    ''' <summary>
    ''' Reads FileName line by line and blanks each list slot from index 1 onward that equals a line
    ''' once all spaces are removed from both. The comparison is case-sensitive. The array's blanked
    ''' slots are what Button2_Click writes back.
    ''' </summary>
    Private Sub BlankEntriesAlreadyInFile(ByRef List() As String, ByVal FileName As String)
        Dim str As New System.IO.StreamReader(FileName)
        Dim xu As Integer = 0

        While str.Peek() <> -1
            Dim z As String
            z = str.ReadLine()
            For xu = 1 To List.Length - 1
                If Replace(List(xu), " ", "") = Replace(z, " ", "") Then
                    List(xu) = ""
                End If
            Next
        End While

        str.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim fbd As New System.Windows.Forms.FolderBrowserDialog
        ' Cancelling the dialog leaves the existing path unchanged.
        If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFilePath.Text = fbd.SelectedPath
        End If
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Confirming leaves the form in the same state as a successful Button2_Click, without
        ' touching any files. Answering No leaves the box checked, and unchecking does nothing.
        If CheckBox1.Checked = True Then
            If MsgBox("Are you sure,you want to skip this step?", MsgBoxStyle.YesNo, _Company) = MsgBoxResult.Yes Then
                grpConfigure.Visible = False
                pnlConfig.Visible = False
                Button1.Enabled = True
                TxtName.Focus()
            End If
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Opening and immediately closing the connection is the test. Success locks pnlOdbc so the
        ' tested DSN, UID and password are what BtnSubmit sends.
        Dim connectionString = "DSN=" + txtDsnName.Text + ";UID=" + txtDsnUID.Text + ";Pwd=" + txtDSNPwd.Text + ";"
        Try
            Dim odbcCon As New System.Data.Odbc.OdbcConnection(connectionString)
            odbcCon.Open()
            odbcCon.Close()
            Button4.Text = "OK"
            pnlOdbc.Enabled = False
            BtnSubmit.Enabled = True
        Catch ex As Exception
            MsgBox("Please check DSN.")
            TxtName.Focus()
            BtnSubmit.Enabled = False
            Button4.Text = "Retry"
        End Try
    End Sub

    Private Sub CmbSoftware_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbSoftware.SelectedIndexChanged
        ' Every change asks for confirmation. Answering No keeps the new selection but leaves the
        ' panels as they were.
        If MsgBox("Are you sure?", MsgBoxStyle.YesNo, "ElmeTro") = MsgBoxResult.Yes Then
            If CmbSoftware.Text = "" Then
                MsgBox("Please select accounting software.", , "ElmeTro")
            ElseIf CmbSoftware.Text = "Tally Solutions" Then
                pnlConfig.Visible = True
                pnlTally.Visible = True
                pnlOdbc.Visible = False
                pnlUrl.Visible = False
                BtLoadCompany.Visible = True
                BtLoadCompany.Enabled = True
                TxtName.DropDownStyle = ComboBoxStyle.DropDownList

            ElseIf CmbSoftware.Text = "Busy" Then
                pnlConfig.Visible = False
                grpConfigure.Visible = False
                pnlTally.Visible = False
                ' PnlBusy.Visible is the flag FillCompany and TxtName_SelectedIndexChanged use to
                ' pick the list-based company source.
                PnlBusy.Visible = True
                pnlUrl.Visible = False
                BtLoadCompany.Visible = True
                BtLoadCompany.Enabled = True
                Label12.Text = "Busy Bridge" + Chr(13) + Chr(10) + "(Ip Address)"
                ' Sets the port used by this choice. The Enable of Button1 skips the configuration
                ' step, which applies only to the pnlTally choice.
                txtPort.Text = "1001"
                Button1.Enabled = True
                TxtName.DropDownStyle = ComboBoxStyle.DropDown
            ElseIf CmbSoftware.Text = "ODBC" Then
                pnlConfig.Visible = False
                grpConfigure.Visible = False
                pnlTally.Visible = False
                pnlOdbc.Visible = True
                pnlUrl.Visible = False
                BtLoadCompany.Visible = False
                BtLoadCompany.Enabled = False
                TxtName.DropDownStyle = ComboBoxStyle.DropDown
            ElseIf CmbSoftware.Text = "URL / HTTP Post" Then
                pnlConfig.Visible = False
                grpConfigure.Visible = False
                pnlTally.Visible = False
                ' pnlUrl.Visible decides in BtnSubmit whether dsn and dsnid carry the URL and
                ' method or the DSN values.
                pnlUrl.Visible = True
                BtLoadCompany.Visible = False
                BtLoadCompany.Enabled = False
                TxtName.DropDownStyle = ComboBoxStyle.DropDown
            End If
        End If
    End Sub

    Private Sub txtBooksFrom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBooksFrom.KeyPress
        If Asc(e.KeyChar) <> 8 Then
            If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Reuses an open browser form, looking it up by the name "wbMain1" given below. Each
        ' WebBrowser on it navigates to the link's Tag unless it is already under that address.
        ' Otherwise a new form is created with that name and shown modally.
        If (Application.OpenForms().OfType(Of frmMainForm).Any) Then
            Dim myForm As Form = Application.OpenForms.Item("wbMain1")
            myForm.Activate()
            myForm.Visible = True
            myForm.TopMost = True
            Dim ctl As Control
            For Each ctl In myForm.Controls
                If TypeOf ctl Is WebBrowser Then
                    If Not DirectCast(ctl, WebBrowser).Url.ToString.StartsWith(sender.Tag) Then
                        ObjConMod.Navigate(sender.Tag, DirectCast(ctl, WebBrowser))
                    End If
                End If
            Next
        Else
            Dim newForm As New frmMainForm
            newForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
            newForm.Name = "wbMain1"
            ' Collapses Panel1 so only the browser shows.
            newForm.Panel1.Height = 0
            newForm.wbElmeTro.Tag = sender.Tag
            newForm.ShowDialog()
        End If
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Me.Hide()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        If txtUrl.Text.ToUpper.StartsWith("HTTP") And txtUrl.Text.Trim.Length > 10 And cmbMethod.Text <> "" Then
            pnlUrl.Enabled = False
            BtnSubmit.Enabled = True
        Else
            MsgBox("Please enter valid url.(eg. with http://www.xyz.xya/api.xyz and select method.")
        End If
    End Sub

    ''' <summary>
    ''' Only digits and Backspace pass as typed characters, which keeps the Val and leading-zero
    ''' checks in BtnSubmit_Click working on plain digits.
    ''' </summary>
    Private Sub TxtMobileNo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMobileNo.KeyPress
        If Asc(e.KeyChar) <> 8 Then
            If Asc(e.KeyChar) >= 48 And Asc(e.KeyChar) <= 57 Then
                e.Handled = False
            Else
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the company list. The Cancel button Button7 is handled by Button7_Click_1.
    ''' </summary>
    Private Sub BtLoadCompany_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtLoadCompany.Click
        'Fill company
        FillCompany()
    End Sub

    ''' <summary>
    ''' Hides the tooltip that TxtName_DrawItem may show for a long selected name, for whichever
    ''' control raised the event.
    ''' </summary>
    Private Sub OnDropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs)
        If TypeOf sender Is Control Then
            ToolTip1.Hide(DirectCast(sender, Control))
        End If
    End Sub

    Private Sub TxtName_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TxtName.MouseMove
    End Sub

    Private Sub TxtName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtName.SelectedIndexChanged
        Try
            ' Applies only to the PnlBusy path. The picked CompanyCode is looked up in
            ' dtCompanyList. A match fills the address from column 2, sets the country by text,
            ' which when matched reloads the states through the cascade, and enables submit. No
            ' match keeps submit disabled.
            If PnlBusy.Visible = True Then
                ' The code is inserted between single quotes in a DataTable filter expression. Any
                ' exception from Select is dropped by the empty Catch, leaving BtnSubmit as it
                ' was.
                Dim _dr As DataRow() = Me.dtCompanyList.Select("CompanyCode='" & TxtName.SelectedValue & "'")
                If _dr.Length > 0 Then
                    TxtAddress.Text = _dr(0).Item(2).ToString
                    CmbCountry.Text = "India"
                    BtnSubmit.Enabled = True
                Else
                    BtnSubmit.Enabled = False
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks a custom id with the server. The id must be letters and digits only, and is sent with
    ''' a "*" prefix in a "chkuser" request encrypted for ObjConMod.ApiUrl. "OK" turns the text
    ''' green and enables btChkIDOK; any other answer turns it red. Exceptions are dropped and the
    ''' colour is left unchanged.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Try
            If CheckForAlphaCharacters(txtChkID.Text) = False Then
                MsgBox("ID should not be start with '*'. Use [a-z] or [0-9] only.")
                Exit Sub
            End If
            Dim _jsonChkString As String = "{""reqtype"":""chkuser"",""userid"":""*" + txtChkID.Text.Trim + """}"
            Dim webdata As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(_jsonChkString, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
            Dim djson As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(webdata, "YOUR_ENCRYPTION_KEY"))
            Dim _msg As String = djson.SelectToken("response").ToString
            If _msg.Trim(""""c) = "OK" Then
                txtChkID.ForeColor = System.Drawing.Color.Green
                btChkIDOK.Enabled = True
            Else
                txtChkID.ForeColor = System.Drawing.Color.Red
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button7_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' Unchecking raises chkCustomAccID_CheckedChanged, which clears and re-enables
        ' txtActvCode.
        pnlChkID.Visible = False
        chkCustomAccID.Checked = False
    End Sub

    Private Sub chkCustomAccID_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCustomAccID.CheckedChanged
        If chkCustomAccID.Checked = True Then
            ' The id box starts empty for each new attempt.
            pnlChkID.Visible = True
            txtChkID.Text = ""
            txtChkID.Focus()
        Else
            txtActvCode.Text = ""
            txtActvCode.Enabled = True
        End If
    End Sub

    Private Sub txtChkID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtChkID.TextChanged
        ' Any edit clears the green mark, so green always means the current text passed
        ' Button9_Click. btChkIDOK relies on that colour as its proof.
        txtChkID.ForeColor = System.Drawing.Color.Black
        btChkIDOK.Enabled = False
    End Sub

    Private Sub btChkIDOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btChkIDOK.Click
        If txtChkID.Text.Trim = "" Then
            MsgBox("Please enter id.")
        ElseIf txtChkID.ForeColor = System.Drawing.Color.Green Then
            ' For example "Ab12" becomes "*ab12". The box is locked, and the checked
            ' chkCustomAccID lets BtnSubmit accept the leading "*".
            txtActvCode.Text = "*" + txtChkID.Text.Trim.ToLower
            txtActvCode.Enabled = False
            pnlChkID.Visible = False
        End If
    End Sub
End Class
