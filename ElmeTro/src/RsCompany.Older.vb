' Registers a company with a remote service from a Windows Forms dialog. Loading fills the country
' list, and picking a country or state fills the next list down. The chosen accounting software
' shows one setup path, and each path's check turns on Submit. For Tally, tally.ini is patched,
' the TDL files are written, and the company details are pulled from Tally to fill the form. For
' ODBC the DSN connection is opened as a test, and for URL the address is checked. Submit checks
' the fields, sends an encrypted JSON request and reads the decrypted reply, then passes a
' successful registration to ObjConMod.PhraseBuilder_Thread_xmpp and closes the form.
Imports System.Xml
Imports System.Xml.Linq
Imports System.Data.Odbc
Imports System.Net
Imports System.Net.Mail
Imports System.IO
Imports Microsoft.Win32
Imports Newtonsoft

Public Class RsCompany

#Region "CLASSMODULE"

	Dim objMain As LibMain = New LibMain
	''' <summary>
	''' These take the global credentials as defaults, but the constructor always overwrites them
	''' with the values it is given, and every lookup and the register request use those.
	''' </summary>
	Private _UserEmail As String = ObjConMod.GlobleEMail
	Private _Password As String = ObjConMod.GloblePass
	''' <summary>
	''' Setting a combo's DataSource raises SelectedIndexChanged. This flag stays False until
	''' FillCountry has run, so the first binding does not cascade into FillState. After that, the
	''' state list stays empty until the user changes the country.
	''' </summary>
	Private _FrmLoad As Boolean = False
	Private Sub RsCompany_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		' Enter or Tab moves focus to the next control in tab order, except in the control whose
		' TabIndex is 1. SuppressKeyPress keeps the key from reaching the control as well.
		If Me.ActiveControl.TabIndex <> 1 Then
			If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
				e.SuppressKeyPress = True
				Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
			End If
		End If
	End Sub
	Private Sub RsCompany_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		If e.KeyChar = ChrW(Keys.Enter) Then
			SendKeys.Send(ChrW(Keys.Tab))
		End If
	End Sub

	'FORM LOAD EVENT
	Private Sub RsCompany_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' The flag is set only after the countries are bound, so state and city loading starts
		' with the user's first real selection.
		FillCountry()
		_FrmLoad = True
	End Sub
	Public Sub New(ByVal _ReqUser As String, ByVal _ReqPass As String)
		' This call is required by the Windows Form Designer.
		InitializeComponent()
		_UserEmail = _ReqUser
		_Password = _ReqPass
	End Sub

#End Region

#Region "---FILLING COMBOS----------"

	Private Sub FillCountry()
		CmbCountry.DataSource = objMain.fillCountry(_UserEmail, _Password)
		CmbCountry.DisplayMember = "CountryName"
		CmbCountry.ValueMember = "CountryCode"
	End Sub
	''' <summary>
	''' Called only from the country handler with the selected CountryCode. Rebinding the states
	''' raises CmbState's SelectedIndexChanged, which in turn reloads the cities.
	''' </summary>
	Private Sub FillState(ByVal _CountryCode As String)
		CmbState.DataSource = objMain.fillState(_UserEmail, _Password, _CountryCode)
		CmbState.DisplayMember = "StateName"
		CmbState.ValueMember = "StateCode"
	End Sub
	Private Sub FillCity(ByVal _StateCode As String)
		CmbCity.DataSource = objMain.fillCity(_UserEmail, _Password, _StateCode)
		CmbCity.DisplayMember = "CityName"
		CmbCity.ValueMember = "CityCode"
	End Sub
	Private Sub CmbCountry_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbCountry.SelectedIndexChanged
		If _FrmLoad = True Then
			FillState(CmbCountry.SelectedValue.ToString)
		End If
	End Sub
	Private Sub CmbState_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbState.SelectedIndexChanged
		If _FrmLoad = True Then
			FillCity(CmbState.SelectedValue.ToString)
		End If
	End Sub

#End Region

#Region "---KeyDown EVENTS--------"
	Private Sub TxtName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtName.KeyDown
		If e.KeyCode = Keys.Enter Then
			TxtAddress.Focus()
		End If
	End Sub
	Private Sub TxtAddress_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtAddress.KeyDown
		If e.KeyCode = Keys.Enter Then
			CmbCountry.Focus()
		End If
	End Sub
#End Region

#Region "---Submit EVENTS--------"
	Private Sub BtnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSubmit.Click
		Try
			' Each required check shows a message and stops at the first failure, so later fields
			' are checked only once earlier ones pass.
			If objMain.ClearInject(TxtName.Text) = "" Then
				MessageBox.Show("Please Enter Company Name.")
				TxtName.Focus()
				Exit Sub
			End If
			' checkName returns False when the cleaned name is already registered for this user.
			If objMain.checkName(_UserEmail, _Password, objMain.ClearInject(TxtName.Text)) = False Then
				MessageBox.Show("Company already exist.")
				Exit Sub
			End If
			' The SelectedValue comparison is late-bound, so a country code of 0 counts as no
			' country chosen.
			If CmbCountry.SelectedValue <> 0 Then
			Else
				MessageBox.Show("Please Select Country.")
				CmbCountry.Focus()
				Exit Sub
			End If
			' The state and city checks use the position rather than the value, so the first entry
			' in either list counts as no selection.
			If CmbState.SelectedIndex <> 0 Then
			Else
				MessageBox.Show("Please Select State Name.")
				CmbState.Focus()
				Exit Sub
			End If
			If CmbCity.SelectedIndex <> 0 Then
			Else
				MessageBox.Show("Please Select City Name.")
				CmbCity.Focus()
				Exit Sub
			End If
			If objMain.ClearInject(CmbSoftware.Text) = "" Then
				MessageBox.Show("Please Select Accounting Software.")
				CmbSoftware.Focus()
				Exit Sub
			End If

			If objMain.ClearInject(TxtIp.Text) = "" Then
				MessageBox.Show("Please Enter Ip Address and Port No.")
				Exit Sub
			End If

			If objMain.ClearInject(txtActvCode.Text) = "" Then
				MessageBox.Show("Please Enter Activation Code.")
				txtActvCode.Focus()
				Exit Sub
			End If
			' Val("0123") gives 123, so a leading zero is caught. Text with no leading digits
			' gives 0, which skips the check, and the mobile number is then sent empty.
			If Val(TxtMobileNo.Text) > 0 Then
				If TxtMobileNo.Text.StartsWith("0") = True Then
					MsgBox("Mobile No couldnt start with 0. Enter without 0.")
					Exit Sub
				End If
			End If
			' The request is built by string joining. Free text goes through JsonText so quotes
			' and backslashes are escaped. The codes, IP address and MAC address are inserted as
			' they are. "URL / HTTP Post" is sent as "URL". The dsn and dsnid fields take the URL
			' and method when the URL panel is showing, otherwise the DSN name and user.
			MainModule.jsonString = "{""reqtype"":""register"",""userid"":""" & JsonText(_UserEmail) & """,""passwd"":""" & JsonText(_Password) _
			 & """,""compname"":""" & JsonText(TxtName.Text.Trim) & """,""contactto"":""" & JsonText(TxtContactTo.Text) & """,""address"":""" & JsonText(TxtAddress.Text) & """,""emailid"":""" & JsonText(TxtEmail.Text) _
			 & """,""phoneno"":""" & JsonText(TxtPhNo.Text) & """,""mobileno"":""" & IIf(Val(TxtMobileNo.Text) > 0, JsonText(cmbISDCode.Text + TxtMobileNo.Text), "") _
			 & """,""website"":""" & JsonText(TxtWebsite.Text) & """,""countrycode"":""" & CmbCountry.SelectedValue _
			 & """,""statecode"":""" & CmbState.SelectedValue & """,""citycode"":""" & CmbCity.SelectedValue & """,""tinno"":""" & JsonText(TxtTinNo.Text) _
			 & """,""panno"":""" & JsonText(TxtPanNo.Text) & """,""stno"":""" & JsonText(TxtSTN.Text) & """,""softtype"":""" & JsonText(If(CmbSoftware.Text = "URL / HTTP Post", "URL", CmbSoftware.Text)) _
			 & """,""softpath"":""" & JsonText(TxtIp.Text & ":" & txtPort.Text) & """,""isshare"":""" & IIf(ChkShare.Checked = True, "Y", "N") _
			 & """,""imei"":""" & "" & """,""ipaddress"":""" & objMain.GetIPAddress & """,""macaddress"":""" & objMain.getMacAddress _
			 & """,""actvcode"":""" & JsonText(txtActvCode.Text.ToLower) & """,""software"":""" & JsonText(If(CmbSoftware.Text = "URL / HTTP Post", "URL", CmbSoftware.Text)) _
			 & """,""dsn"":""" & JsonText(If(pnlUrl.Visible = True, txtUrl.Text, txtDsnName.Text)) & """,""dsnid"":""" & JsonText(If(pnlUrl.Visible, cmbMethod.Text, txtDsnUID.Text)) _
			 & """,""dsnpwd"":""" & JsonText(txtDSNPwd.Text) & """,""frmbooksdate"":""" & JsonText(txtBooksFrom.Text) & """}"
			' The same fixed key encrypts the request and decrypts the reply before it is parsed
			' as a JSON object.
			MainModule.result_post = MainModule.objMaster.SendRequest(ObjConMod.EncryptWithKey(MainModule.jsonString, "ENCRYPTION_KEY_PLACEHOLDER"))
			MainModule.readingJson = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(MainModule.result_post, "ENCRYPTION_KEY_PLACEHOLDER"))
			' ToString on the token may keep its quotes, so they are removed before comparing with
			' "OK". Any other text is shown to the user as the failure reason.
			If Replace(MainModule.readingJson("response").ToString, """", "") = "OK" Then
				MsgBox("Congratulations ! Company activated for transaction successful.")
				' The request number is lowercased. The last date argument is the current year and
				' month followed by "01", which is the first day of the current month.
				ObjConMod.PhraseBuilder_Thread_xmpp(Replace(MainModule.readingJson("reqno").ToString, """", "").ToLower, TxtName.Text, TxtIp.Text + ":" + txtPort.Text, MainMDIForm.TvCompany, Me, False, 5, "Y", "Y", IIf(CmbSoftware.Text = "URL / HTTP Post", "URL", CmbSoftware.Text), IIf(pnlUrl.Visible = True, txtUrl.Text, txtDsnName.Text), IIf(pnlUrl.Visible = True, cmbMethod.Text, txtDsnUID.Text), txtDSNPwd.Text, txtBooksFrom.Text, Format(Date.Now, "yyyyMM") + "01", _Password)
				Me.Close()
			Else
				MessageBox.Show(Replace(MainModule.readingJson("response").ToString, """", ""))
			End If
		Catch ex As Exception
			' Network, decryption and parsing failures, or a reply with no "response" key, all end
			' here as a message box.
			MsgBox(ex.Message)
		End Try
	End Sub
	''' <summary>
	''' JsonConvert.ToString returns a complete JSON string literal with its quotes, so the first
	''' and last characters are dropped. For example, a"b becomes "a\"b" and then a\"b, ready to sit
	''' inside quotes that are already there.
	''' </summary>
	Private Function JsonText(ByVal s As String) As String
		Dim q As String = Newtonsoft.Json.JsonConvert.ToString(s)
		Return q.Substring(1, q.Length - 2)
	End Function
	Public Sub AdNewNodeCompany(ByVal UserID As String, ByVal CompanyName As String, ByVal UrlPort As String, ByRef tv As TreeView, ByRef FrmSource As Form)
		Try
			Dim str As String = UrlPort.ToString()
			Dim words As String() = str.Split(New Char() {":"c})
			Dim ReadingPort As Integer = 0

			If words.Length = 0 Then
				UrlPort = "127.0.0.1"
				ReadingPort = 9000
			ElseIf words.Length = 1 Then
				UrlPort = words(0)
				ReadingPort = 9000
			Else
				UrlPort = words(0)
				ReadingPort = words(1)
			End If

			'FIll Online company datatable
			Dim drOnline As DataRow = ObjConMod.DtOnlineCompany.NewRow
			' Column 0 holds the user ID and column 1 the company name.
			drOnline.Item(0) = UserID
			drOnline.Item(1) = CompanyName
			ObjConMod.DtOnlineCompany.Rows.Add(drOnline)

			'Add TREEVIEW NODE
			Dim newNode As New TreeNode
			newNode.Name = UserID
			newNode.Text = CompanyName
			newNode.Tag = CompanyName
			' Needs a root node at index 0 to exist. The company goes under it, with its node Name
			' set to the user ID.
			tv.Nodes(0).Nodes.Add(newNode) ' Add to company root node
			tv.ExpandAll()

			'Add page to respective mdichild form and tabs
			Dim newPage As New FrmTally
			newPage.Name = UserID
			' The new FrmTally becomes an MDI child of the calling form when that form is an MDI
			' container, otherwise of the calling form's own MDI parent.
			If FrmSource.IsMdiContainer = True Then
				newPage.MdiParent = FrmSource
			Else
				newPage.MdiParent = FrmSource.MdiParent
			End If
			newPage.txtUserID.Text = UserID
			' The password comes from the global ObjConMod.GloblePass, not from this form's
			' _Password.
			newPage.txtPwd.Text = ObjConMod.GloblePass
			newPage.txtIpAdd.Text = UrlPort
			newPage.txtPort.Text = ReadingPort
			newPage.CmbCompany.Text = CompanyName
			newPage.Dock = DockStyle.Fill
			newPage.Show() 'ensure to show
		Catch ex As Exception
		End Try
	End Sub
#End Region

#Region "---CANCEL FORM EVENTS-----"

	Private Sub TextBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress
		' Only backspace (8) and the digits '0'–'9' (48–57) reach the text box. Every other key
		' press is marked handled and dropped.
		If Asc(e.KeyChar) <> 8 Then
			If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
				e.Handled = True
			End If
		End If
	End Sub
	Private Sub TxtPhNo_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtPhNo.KeyPress
		If Asc(e.KeyChar) <> 8 Then
			If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
				e.Handled = True
			End If
		End If
	End Sub

	Private Sub TxtIp_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtIp.KeyPress
	End Sub

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		Dim dt As New DataTable("dtCompany")
		Dim LastAlterID As String = ""
		' The fields are read back by position, in the order listed here: 0 Name, 1 CountryName, 2
		' StateName, 3 Address, 4 MobileNumbers, 5 PhoneNumbers, 6 Email, 7 BooksFrom. The company
		' is matched on its encoded name.
		If ObjConMod.PullData("", "Company", TxtIp.Text, "$Name,$CountryName,$StateName,$Address,$MobileNumbers,$PhoneNumbers,$Email,$BooksFrom", "$Name=""" + ObjConMod.ConverToEncode(TxtName.Text) + """", dt, LastAlterID, "", "", Val(txtPort.Text)) = False Then
			MsgBox("Please check tally. Tally and Company should be open.")
			TxtName.Focus()
			BtnSubmit.Enabled = False
			Button1.Text = "Retry"
			Exit Sub
		End If
		' An empty result gets the same handling as a failed pull: Submit stays off and the button
		' offers a retry.
		If dt.Rows.Count = 0 Then
			MsgBox("Please check tally. Tally and Company should be open.")
			Button1.Text = "Retry"
			BtnSubmit.Enabled = False
			TxtName.Focus()
		Else
			TxtAddress.Text = dt.Rows(0)(3).ToString
			' The country must be set before the state. Selecting a country by its text reloads
			' the state list, and only then can the state name be found. The city is left for the
			' user to pick.
			CmbCountry.Text = dt.Rows(0)(1).ToString
			CmbState.Text = dt.Rows(0)(2).ToString
			TxtPhNo.Text = dt.Rows(0)(5).ToString
			TxtMobileNo.Text = dt.Rows(0)(4).ToString
			TxtEmail.Text = dt.Rows(0)(6).ToString
			txtBooksFrom.Text = dt.Rows(0)(7).ToString
			txtBooksFrom.Enabled = False
			Button1.Text = "OK"

			BtnSubmit.Enabled = True
		End If
	End Sub

	Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
		' The form is hidden here, not closed, so it and its entered values stay in memory.
		Me.Hide()
	End Sub

	Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
		Try
			' Tally must not be running, because its tally.ini is rewritten below.
			If ObjConMod.GetAllProcess("tally") = True Then
				MsgBox("Tally is Running. Please close tally first.")
			Else
				If txtFilePath.Text = "" Then
					MsgBox("Choose Path!", , _Company)
					Exit Sub
				End If
				Dim dInfo As New DirectoryInfo(txtFilePath.Text)
				Dim TallyIniPath As String = txtFilePath.Text + "\tally.ini"
				If (System.IO.File.Exists(TallyIniPath)) Then
					' The array has seven slots, and slot 6 stays Nothing. VB treats Nothing as
					' equal to "", so that slot is never written.
					Dim AryLst(6) As String
					AryLst(0) = "User TDL=Yes"
					AryLst(1) = "tdl=" + txtFilePath.Text + "\" + "filtered-vouchers.txt"
					AryLst(2) = "tdl=" + txtFilePath.Text + "\" + "partyvch.txt"
					AryLst(3) = "tdl=" + txtFilePath.Text + "\" + "VchHavingSpecificGuid.txt"
					AryLst(4) = "tdl=" + txtFilePath.Text + "\" + "VchOfSpecificLedgerAll.txt"
					AryLst(5) = "tdl=" + txtFilePath.Text + "\" + "ElmeTroAllVoucher.txt"
					' Clears the TDL entries that tally.ini already lists, so they are not added
					' twice. Slot 0, "User TDL=Yes", is never cleared.
					DefineArray(AryLst, TallyIniPath)
					Dim objReader As New System.IO.StreamReader(TallyIniPath)
					Dim STR As String = ""
					Dim STR1 As String
					Dim arr As String()
					Do While objReader.Peek() <> -1
						STR1 = objReader.ReadLine()
						arr = STR1.Split(New Char() {"="c})
						' Each line whose key is USER TDL is replaced by the remaining entries,
						' one per line. All other lines are copied unchanged. If the file has no
						' USER TDL line, none of the entries are added.
						If Trim(arr(0).ToUpper) = "USER TDL" Then
							For l As Integer = 0 To (AryLst.Length - 1)
								If l <> AryLst.Length - 1 Then
									If AryLst(l) <> "" Then
										STR += AryLst(l) & vbCrLf
									End If
								Else
									If AryLst(l) <> "" Then
										STR += AryLst(l)
									End If
								End If
							Next
						Else
							STR += STR1 & vbCrLf
						End If
					Loop
					objReader.Close()
					' The file is deleted first, so the writer opened in append mode starts an
					' empty file and the rebuilt text replaces the old text.
					If (System.IO.File.Exists(TallyIniPath)) Then
						System.IO.File.Delete(TallyIniPath)
					End If
					' Write to the file
					Dim objWriter As New System.IO.StreamWriter(TallyIniPath, True)
					objWriter.Write(STR)
					objWriter.Close()

					' The five TDL files named in tally.ini are written into the chosen folder
					' from embedded resources, overwriting any copies already there.
					objWriter = New System.IO.StreamWriter(txtFilePath.Text + "\" + "filtered-vouchers.txt")
					objWriter.Write(My.Resources.filtered_vouchers)
					objWriter.Close()

					objWriter = New System.IO.StreamWriter(txtFilePath.Text + "\" + "partyvch.txt")
					objWriter.Write(My.Resources.partyvch)
					objWriter.Close()

					objWriter = New System.IO.StreamWriter(txtFilePath.Text + "\" + "VchHavingSpecificGuid.txt")
					objWriter.Write(My.Resources.VchHavingSpecificGuid)
					objWriter.Close()

					objWriter = New System.IO.StreamWriter(txtFilePath.Text + "\" + "VchOfSpecificLedgerAll.txt")
					objWriter.Write(My.Resources.VchOfSpecificLedgerAll)
					objWriter.Close()

					objWriter = New System.IO.StreamWriter(txtFilePath.Text + "\" + "ElmeTroAllVoucher.txt")
					objWriter.Write(My.Resources.ElmeTroAllVoucher)
					objWriter.Close()

					MsgBox("Done!", , _Company)
					grpConfigure.Visible = False
					Button1.Enabled = True
					TxtName.Focus()
				Else
					MsgBox("Invalid Path!", , _Company)
				End If
			End If
		Catch ex As Exception
			' Any I/O failure, including an unreadable folder, is reported as a path problem.
			MsgBox("Choose Path!", , _Company)
		End Try
	End Sub
	''' <summary>
	''' Entries are compared with all spaces removed. For example, an existing line "tdl =
	''' C:\T\partyvch.txt" matches "tdl=C:\T\partyvch.txt" and clears that slot in the caller's
	''' array, which is passed ByRef.
	''' </summary>
	Private Sub DefineArray(ByRef List() As String, ByVal FileName As String)
		Dim objReader As New System.IO.StreamReader(FileName)
		Dim i As Integer
		Do While objReader.Peek() <> -1
			Dim STR1 As String = objReader.ReadLine()
			For i = 1 To List.Length - 1
				If Replace(List(i), " ", "") = Replace(STR1, " ", "") Then
					List(i) = ""
				End If
			Next
		Loop
		objReader.Close()
	End Sub

	Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
		Dim dlg As New FolderBrowserDialog
		If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
			Me.txtFilePath.Text = dlg.SelectedPath
		End If
	End Sub

	''' <summary>
	''' Confirming skips the Tally setup and turns on the pull button. Unchecking the box changes
	''' nothing.
	''' </summary>
	Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
		If CheckBox1.Checked = True Then
			If MsgBox("Are you sure,you want to skip this step?", MsgBoxStyle.YesNo, _Company) = MsgBoxResult.Yes Then
				grpConfigure.Visible = False
				Button1.Enabled = True
				TxtName.Focus()
			End If
		End If
	End Sub
	Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
		' The DSN name, user and password are joined into the connection string unescaped. Opening
		' and closing the connection is the whole test.
		Dim MyConnectionString As String = "DSN=" & txtDsnName.Text & ";UID=" & txtDsnUID.Text & ";Pwd=" & txtDSNPwd.Text & ";"
		Try
			Dim myConnection As OdbcConnection = New OdbcConnection(MyConnectionString)
			myConnection.Open()
			myConnection.Close()
			Button4.Text = "OK"
			' A successful test locks the ODBC fields, so the values sent on Submit are the ones
			' that were tested.
			pnlOdbc.Enabled = False
			BtnSubmit.Enabled = True
		Catch Ex As Exception
			MsgBox("Please check DSN.")
			TxtName.Focus()
			BtnSubmit.Enabled = False
			Button4.Text = "Retry"
		End Try
	End Sub

	Private Sub CmbSoftware_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbSoftware.SelectedIndexChanged
		' Answering No leaves the panels as they were, even though the combo now shows the new
		' choice.
		If MsgBox("Are you sure?", MsgBoxStyle.YesNo, "ElmeTro") = MsgBoxResult.Yes Then
			If CmbSoftware.Text = "" Then
				MsgBox("Please select accounting software.", MsgBoxStyle.OkOnly, "ElmeTro")
			Else
				If CmbSoftware.Text = "Tally Solutions" Then
					pnlConfig.Visible = True
					pnlTally.Visible = True
					pnlOdbc.Visible = False
					pnlUrl.Visible = False
				ElseIf CmbSoftware.Text = "ODBC" Then
					pnlConfig.Visible = False
					grpConfigure.Visible = False
					pnlTally.Visible = False
					pnlOdbc.Visible = True
					pnlUrl.Visible = False
				ElseIf CmbSoftware.Text = "URL / HTTP Post" Then
					pnlConfig.Visible = False
					grpConfigure.Visible = False
					pnlTally.Visible = False
					' Submit reads pnlUrl.Visible to decide whether the URL fields or the DSN
					' fields are sent.
					pnlUrl.Visible = True
				End If
			End If
		End If
	End Sub

	Private Sub TextBox1_KeyPress1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBooksFrom.KeyPress
		If Asc(e.KeyChar) <> 8 Then
			If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
				e.Handled = True
			End If
		End If
	End Sub

	Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
		Dim f As FormCollection = Application.OpenForms
		' When a frmMainForm is already open, the form named "wbMain1" is brought forward. Each
		' WebBrowser on it is sent to the link's Tag unless its URL already starts with that Tag.
		If f.OfType(Of frmMainForm).Any Then
			Dim objFrm As Form = f.Item("wbMain1")
			objFrm.Activate()
			objFrm.Visible = True
			objFrm.TopMost = True
			For Each ctrl As Control In objFrm.Controls
				If TypeOf ctrl Is WebBrowser Then
					If Not CType(ctrl, WebBrowser).Url.ToString.StartsWith(sender.Tag) Then
						ObjConMod.Navigate(sender.Tag, CType(ctrl, WebBrowser))
					End If
				End If
			Next
		Else
			' Otherwise a new modal browser form is created, with the target address passed
			' through the browser's Tag.
			Dim FrmWeb As New frmMainForm
			FrmWeb.FormBorderStyle = FormBorderStyle.FixedSingle
			FrmWeb.Name = "wbMain1"
			FrmWeb.Panel1.Height = 0
			FrmWeb.wbElmeTro.Tag = sender.Tag
			FrmWeb.ShowDialog()
		End If
	End Sub

	Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
		Me.Hide()
	End Sub

	Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
		If txtUrl.Text.ToUpper.StartsWith("HTTP") And txtUrl.Text.Trim.Length > 10 And Not cmbMethod.Text = "" Then
			pnlUrl.Enabled = False
			BtnSubmit.Enabled = True
		Else
			MsgBox("Please enter valid url.(eg. with http://www.xyz.xya/api.xyz and select method.")
		End If
	End Sub

	Private Sub TxtMobileNo_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMobileNo.KeyPress
		If Asc(e.KeyChar) <> 8 Then
			' Same rule as the other number boxes: digits and backspace are kept, and every other
			' key is dropped.
			If Asc(e.KeyChar) >= 48 And Asc(e.KeyChar) <= 57 Then
				e.Handled = False
			Else
				e.Handled = True
			End If
		End If
	End Sub
#End Region

End Class
