' Stores and reads per-account settings in the SQLite ConfigMaster table through the shared
' SqlConn, and sends XMPP subscribe and unsubscribe presences for contacts. It adds roster nodes
' to MainMDIForm.TvCompany from any thread, converts RichTextBox formatting to HTML, and probes
' connectivity. AddOnlineCompany runs a fixed sequence: parse host and port, append a
' DtOnlineCompany row and a tree node, read or seed per-user registry flags, open the child form
' matching the software type, then create a per-user table. SetConfigValues and GetConfigItems
' need SqlConn open. AdRoasterTreeView needs the parent node to exist already.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization
Imports FlexCell
Imports Microsoft.Office.Interop
Imports System.IO.IsolatedStorage
Imports System.Net.Mail
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports System.Data.SQLite

Partial Module ObjConMod

    ''' <summary>
    ''' Upsert keyed by MapType, AccID (taken from ElmeTroID) and PartyAccID over active rows. If no
    ''' active row matches, it inserts one; otherwise it updates MapValue. Nothing arguments become
    ''' "", so a null key and an empty key match the same row. The result is True only when exactly
    ''' one row was affected, and any exception gives False. Note that the argument order differs
    ''' from GetConfigItems.
    ''' </summary>
    Public Function SetConfigValues(ByVal MapType As String, ByVal MapValue As String, ByVal ElmeTroID As String, ByVal PartyAccID As String) As Boolean

        Dim count As Integer
        Dim bStatus As Boolean = False
        Dim ConfigCmd As SQLiteCommand
        Dim ConfigReader As SQLiteDataReader

        Try

            ' The lookup reader is used only to test whether a matching active row exists. Its
            ' value is never read.
            ConfigCmd = New SQLiteCommand("SELECT MapValue FROM ConfigMaster WHERE MapType=@MapType AND AccID=@AccID and PartyAccID=@PartyAccID and ActiveStatus='Y'", SqlConn)
            ConfigCmd.Parameters.AddWithValue("@MapType", If(MapType, ""))
            ConfigCmd.Parameters.AddWithValue("@AccID", If(ElmeTroID, ""))
            ConfigCmd.Parameters.AddWithValue("@PartyAccID", If(PartyAccID, ""))
            ConfigReader = ConfigCmd.ExecuteReader()

            If Not ConfigReader.Read() Then
                ' The reader is closed and the lookup command disposed before the write command
                ' runs, so no statement stays open on the shared connection.
                ConfigReader.Close()
                ConfigCmd.Dispose()

                ConfigCmd = New SQLiteCommand("Insert Into ConfigMaster(AccID,PartyAccID,MapType,MapValue,ActiveStatus) Values(@AccID,@PartyAccID,@MapType,@MapValue,'Y')", SqlConn)
                ConfigCmd.Parameters.AddWithValue("@AccID", If(ElmeTroID, ""))
                ConfigCmd.Parameters.AddWithValue("@PartyAccID", If(PartyAccID, ""))
                ConfigCmd.Parameters.AddWithValue("@MapType", If(MapType, ""))
                ConfigCmd.Parameters.AddWithValue("@MapValue", If(MapValue, ""))
                ' A single-row insert reports 1 on success. Any other count is treated as failure.
                count = ConfigCmd.ExecuteNonQuery()

                If count = 1 Then
                    bStatus = True
                Else
                    bStatus = False
                End If
                ConfigCmd.Dispose()

            Else
                ConfigReader.Close()
                ConfigCmd.Dispose()

                ConfigCmd = New SQLiteCommand("Update ConfigMaster Set MapValue=@MapValue WHERE PartyAccID=@PartyAccID AND AccID=@AccID and MapType=@MapType and ActiveStatus='Y'", SqlConn)
                ConfigCmd.Parameters.AddWithValue("@MapValue", If(MapValue, ""))
                ConfigCmd.Parameters.AddWithValue("@PartyAccID", If(PartyAccID, ""))
                ConfigCmd.Parameters.AddWithValue("@AccID", If(ElmeTroID, ""))
                ConfigCmd.Parameters.AddWithValue("@MapType", If(MapType, ""))
                ' The update touches every matching active row. For example, two duplicate active
                ' rows give count=2, and the function returns False even though both rows were
                ' changed.
                count = ConfigCmd.ExecuteNonQuery()

                If count = 1 Then
                    bStatus = True
                Else
                    bStatus = False
                End If
                ConfigCmd.Dispose()

            End If
        Catch ex As Exception
            bStatus = False
        End Try
        Return bStatus
    End Function

    ''' <summary>
    ''' Takes PartyAccID first and MapType last, unlike SetConfigValues. Returns the MapValue of the
    ''' first active matching row. The result is "" when nothing matches or on any error, so callers
    ''' cannot tell a missing key from a stored empty value or a failure.
    ''' </summary>
    Public Function GetConfigItems(ByVal PartyAccID As String, ByVal ElmeTroID As String, ByVal MapType As String) As String


        Dim MapValue As String = ""
        Dim ConfigCmd As SQLiteCommand
        Dim ConfigReader As SQLiteDataReader


        Try
            ConfigCmd = New SQLiteCommand("SELECT MapValue FROM ConfigMaster WHERE MapType=@MapType AND AccID=@AccID and PartyAccID=@PartyAccID and ActiveStatus='Y'", SqlConn)
            ConfigCmd.Parameters.AddWithValue("@MapType", If(MapType, ""))
            ConfigCmd.Parameters.AddWithValue("@AccID", If(ElmeTroID, ""))
            ConfigCmd.Parameters.AddWithValue("@PartyAccID", If(PartyAccID, ""))
            ConfigReader = ConfigCmd.ExecuteReader()

            ' The inner Finally closes the reader and disposes the command even if reading throws,
            ' before the outer Catch turns the error into "".
            Try
                If ConfigReader.Read() Then
                    ' Item returns an Object that is converted implicitly to String. A DBNull
                    ' column value fails that conversion and ends in the Catch, giving "".
                    MapValue = ConfigReader.Item("MapValue")
                End If
            Finally
                ConfigReader.Close()
                ConfigCmd.Dispose()
            End Try
        Catch ex As Exception
            MapValue = ""
        End Try
        Return MapValue

    End Function

    ''' <summary>
    ''' Sends a subscribe presence to the contact, then rebroadcasts our own presence. Nothing is
    ''' sent unless the connection is authenticated, in which case the result is False. True means
    ''' only that the request was sent, not that the contact accepted it. UseSrvr is appended to
    ''' Accid as is, with no separator added.
    ''' </summary>
    Public Function AddContact(ByVal Accid As String, ByRef axmpp As XmppClientConnection) As Boolean
        AddContact = False

        Try
            If axmpp.Authenticated Then
                Dim pres As New Presence
                pres.To = New agsXMPP.Jid(Accid & Objconmod.UseSrvr)
                pres.Type = PresenceType.subscribe
                axmpp.Send(pres)
                axmpp.SendMyPresence()

                AddContact = True

            End If
        Catch ex As Exception
            AddContact = False
        End Try

    End Function
    ''' <summary>
    ''' Adds a child under the first node anywhere in TvCompany whose key matches the upper-cased
    ''' ParentNodeName. For example, parent "Friends" and node "abc" look for key "FRIENDS", then
    ''' for child key "Friends#abc", where the parent part is not upper-cased. The result is False
    ''' if the parent is missing, the child already exists, or Invoke throws. It is True only after
    ''' the node was added.
    ''' </summary>
    Public Function AdRoasterTreeView(ByVal NodeName As String, ByVal NodeText As String, ByVal ParentNodeName As String) As Boolean
        Dim treemain As TreeNode()
        Dim childNodes As TreeNode()
        Dim tree As TreeNode
        Dim ParentNodeKey As String = String.Empty
        NodeText = Trim(NodeText)

        ParentNodeKey = ParentNodeName.ToUpper()
        treemain = MainMDIForm.TvCompany.Nodes.Find(ParentNodeKey, True)

        If treemain.Length > 0 Then
            childNodes = treemain(0).Nodes.Find(ParentNodeName & "#" & NodeName, True)
            If childNodes.Length > 0 Then
                AdRoasterTreeView = False
            Else
                tree = New TreeNode()
                tree.Name = ParentNodeName & "#" & NodeName
                tree.Text = NodeText
                tree.Tag = NodeText
                ' UpdateTreeDelegate is a shared field that is reassigned on every call.
                UpdateTreeDelegate = New UpdateTree(AddressOf AddNode)
                Try
                    ' Invoke runs AddNode on the thread that owns TvCompany and blocks until it
                    ' returns, so this method can be called from a non-UI thread such as a
                    ' messaging callback. DoEvents then pumps pending messages so the new node is
                    ' painted.
                    MainMDIForm.TvCompany.Invoke(UpdateTreeDelegate, tree, treemain(0))
                    AdRoasterTreeView = True
                    Windows.Forms.Application.DoEvents()
                Catch ex As Exception

                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' nodeName is typed Object, so the Add overload is chosen at run time. Passing the prepared
    ''' TreeNode adds that node itself, keeping its Name and Tag, rather than a new node built from
    ''' text.
    ''' </summary>
    Public Function AddNode(ByVal nodeName As Object, ByVal CurrentNode As TreeNode) As TreeNode
        Return CurrentNode.Nodes.Add(nodeName)
    End Function
    Public Sub CloseForm(ByRef FrmForm As FrmTally)
        FrmForm.CloseCurrentForm()
    End Sub


    ''' <summary>
    ''' Sends an unsubscribe presence and rebroadcasts our own presence. There is no authentication
    ''' check and no Try, so send errors reach the caller, unlike AddContact.
    ''' </summary>
    Public Sub DisconnetUser(ByRef xmpp As XmppClientConnection, ByVal FriendID As String)

        Dim sPres As Presence
        sPres = New Presence
        sPres.To = New Jid(FriendID & Objconmod.UseSrvr)
        sPres.Type = PresenceType.unsubscribe

        xmpp.Send(sPres)
        xmpp.SendMyPresence()
    End Sub

    ''' <summary>
    ''' Walks the text one character at a time by selecting it and reading SelectionColor and
    ''' SelectionFont. It opens a new span when the color, family or size changes, and emits b or i
    ''' tags when bold or italic toggles. The selection is moved as a side effect, and the whole
    ''' text is left selected at the end.
    ''' </summary>
    Public Function ConvertToHTML(ByVal Box As System.Windows.Forms.RichTextBox) As String

        Dim count As Long
        Dim textLen As Long
        Dim BColor As String
        Dim HasBold As Boolean
        Dim HasItalic As Boolean
        Dim FontFamily As String
        Dim FontSize As Short
        Dim HTML As String
        Dim iChar As Integer
        Dim sSpan As String()


        ' Empty text returns early, because Select(0, 1) and Substring(0, 1) below need at least
        ' one character.
        If Box.Text.Length = 0 Then Return ""

        count = 0 : textLen = Box.TextLength

        Box.Select(0, 1)

        HTML = "<html>"
        ' The color is written as a KnownColor enum name, e.g. Black.
        BColor = Box.SelectionColor.ToKnownColor.ToString
        HasBold = Box.SelectionFont.Bold
        HasItalic = Box.SelectionFont.Italic
        FontFamily = Box.SelectionFont.FontFamily.Name
        ' The Single size is rounded into a Short, so 9.75pt becomes 10.
        FontSize = Box.SelectionFont.Size

        sSpan = New String() _
                    {HTML, _
                     "<span style=""font-family: ", _
                     FontFamily, "; font-size: ", _
                     FontSize, "pt; color: ", BColor, """>"}
        HTML = String.Concat(sSpan)

        If HasBold Then HTML &= "<b>"
        If HasItalic Then HTML &= "<i>"

        ' The first character is emitted directly after the opening tags, without the line-feed
        ' check used in the loop.
        HTML &= Box.Text.Substring(0, 1)

        ' iChar is 1-based. Select(iChar - 1, 1) and Mid(Box.Text, iChar, 1) address the same
        ' character; for example, iChar=2 selects index 1 and appends the second character.
        For iChar = 2 To Box.Text.Length

            Box.Select(iChar - 1, 1)
            ' A line feed gets "<br>" added in front of it, and the line-feed character itself is
            ' still appended below.
            If Box.Text.Substring(iChar - 1, 1) = Convert.ToChar(10) Then
                HTML &= "<br>"
            End If

            ' A change in any one of color, family or size closes the current span and opens a new
            ' one carrying all three current values.
            If Box.SelectionColor.ToKnownColor.ToString <> BColor Or _
               Box.SelectionFont.FontFamily.Name <> FontFamily Or _
               Box.SelectionFont.Size <> FontSize Then

                sSpan = New String() _
                             {HTML, _
                              "</span><span style=""font-family: ", _
                              Box.SelectionFont.FontFamily.Name, "; font-size: ", _
                              Box.SelectionFont.Size, "pt; color: ", Box.SelectionColor.ToKnownColor.ToString, """>"}
                HTML = String.Concat(sSpan)

            End If

            If Box.SelectionFont.Bold <> HasBold Then
                If Not Box.SelectionFont.Bold Then
                    HTML &= "</b>"
                Else
                    HTML &= "<b>"
                End If
            End If

            If Box.SelectionFont.Italic <> HasItalic Then
                If Not Box.SelectionFont.Italic Then
                    HTML &= "</i>"
                Else
                    HTML &= "<i>"
                End If
            End If

            HTML &= Mid(Box.Text, iChar, 1)

            ' Records this character's formatting so the next character is compared against it.
            BColor = Box.SelectionColor.ToKnownColor.ToString
            HasBold = Box.SelectionFont.Bold
            HasItalic = Box.SelectionFont.Italic
            FontFamily = Box.SelectionFont.FontFamily.Name
            FontSize = Box.SelectionFont.Size

        Next


        If HasBold Then HTML &= ""
        If HasItalic Then HTML &= ""

        HTML &= "</span></html>"

        ' count is still 0 here, so this selects the entire text rather than restoring the earlier
        ' selection.
        Box.Select(count, textLen)

        Return HTML

    End Function
    ''' <summary>
    ''' Tries a TCP connection to InternetHost on port 80. Success gives True and any failure gives
    ''' False. The connect blocks the calling thread until it succeeds or times out.
    ''' </summary>
    Public Function IsInternetOn() As Boolean
        IsInternetOn = False
        Try
            Dim tcp As New System.Net.Sockets.TcpClient(InternetHost, 80)
            tcp.Close()
            IsInternetOn = True
        Catch ex As Exception
            IsInternetOn = False
        End Try

    End Function

    Public Sub Navigate(ByVal address As String, ByRef Wb As WebBrowser)
        If String.IsNullOrEmpty(address) Then Return
        If address.Equals("about:blank") Then Return
        If Not address.StartsWith("http://") And _
           Not address.StartsWith("https://") Then
            address = "http://" + address
        End If
        Try
            Wb.Navigate(New Uri(address))
        Catch e As System.UriFormatException
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Registers one online company. It adds a DtOnlineCompany row and a tree node, syncs the
    ''' per-user registry flags, opens the form for the software type, and creates the per-user
    ''' table. The outer Try swallows every error with no rollback, so a failure midway leaves the
    ''' earlier steps in place, for example a row and tree node with no form.
    ''' </summary>
    Public Sub AddOnlineCompany(ByVal UserID As String, ByVal CompanyName As String, ByVal UrlPort As String, ByRef tv As TreeView, ByRef FrmSource As Form, ByVal IsSplash As Boolean, ByVal MaxCompany As String, ByVal AllowPaymentVoucher As String, ByVal AllowSalesInvoice As String, ByVal Software As String, ByVal dsn As String, ByVal dsnid As String, ByVal dsnpwd As String, ByVal BooksFrmDate As String, ByVal PostFromDate As String, ByVal Passw As String, Optional ByVal ExcelImport As String = "N", Optional ByVal InvoiceAddEdit As String = "N", Optional ByVal ServerUrl As String = "", Optional ByVal CompMobileNo As String = "")
        Dim drnew As DataRow
        Dim UrlParts() As String
        Dim TvNode As TreeNode
        Dim PortNo As Integer = 0

        Try

            UrlParts = UrlPort.Split(":")

            If UrlParts.Length = 0 Then
                If Software = "Busy" Then
                    UrlPort = UrlPort
                Else
                    PortNo = 9000
                End If
            ElseIf UrlParts.Length = 1 Then
                UrlPort = UrlParts(0)
                PortNo = 9000
            Else
                If Software = "Busy" Then
                    UrlPort = UrlPort
                Else
                    UrlPort = UrlParts(0)
                    PortNo = UrlParts(1)
                End If
            End If

            CompanyName = Trim(CompanyName)

            ' Columns are filled by position, so DtOnlineCompany must hold at least 14 columns in
            ' this order. PortNo is stored as trimmed text.
            drnew = DtOnlineCompany.NewRow()
            drnew(0) = UserID
            drnew(1) = Trim(CompanyName)
            drnew(2) = Trim(UrlPort)
            drnew(3) = Trim(PortNo)
            drnew(4) = Trim(MaxCompany)
            drnew(5) = Trim(AllowPaymentVoucher)
            drnew(6) = Trim(AllowSalesInvoice)
            drnew(7) = Trim(Software)
            drnew(8) = Trim(dsn)
            drnew(9) = Trim(dsnid)
            drnew(10) = Trim(dsnpwd)
            drnew(11) = Trim(BooksFrmDate)
            drnew(12) = Trim(PostFromDate)
            drnew(13) = Trim(Passw)

            DtOnlineCompany.Rows.Add(drnew)

            TvNode = New TreeNode()

            TvNode.Name = UserID
            TvNode.Text = CompanyName
            TvNode.Tag = CompanyName

            ' The company node goes under the first root of tv, so tv must already have a root.
            ' Otherwise this throws after the row was added.
            tv.Nodes.Item(0).Nodes.Add(TvNode)
            tv.CollapseAll()

            ' These string defaults are passed to the forms whenever the registry is not read.
            ' This includes the first-run path below, which writes "False" values but leaves these
            ' locals unchanged.
            Dim SVstatus As String = "True"
            Dim PVstatus As String = "True"
            Dim PBZedStatus As String = "True"
            Dim BatchImeiSt As String = "False"
            Dim MatchQtySt As String = "True"

            Try
                ' The key is opened writable at _RegPath. If it is absent, SOFTWARE\elmeTro is
                ' created and all five flags for this user are seeded with "False".
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(_RegPath, True)
                If regKey Is Nothing Then
                    regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\elmeTro", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)

                    regKey.SetValue(UserID & "fsv", "False")
                    regKey.SetValue(UserID & "fpv", "False")
                    regKey.SetValue(UserID & "BatchIMEI", "False")
                    regKey.SetValue(UserID & "chkZedPost", "False")
                    regKey.SetValue(UserID & "chkMatchQty", "False")
                    regKey.Close()
                Else
                    Try
                        ' GetValue returns Nothing for a missing name. Each missing flag is then
                        ' written as "False" and read back.
                        PVstatus = regKey.GetValue(UserID & "fpv")
                        SVstatus = regKey.GetValue(UserID & "fsv")
                        BatchImeiSt = regKey.GetValue(UserID & "BatchIMEI")
                        PBZedStatus = regKey.GetValue(UserID & "chkZedPost")
                        MatchQtySt = regKey.GetValue(UserID & "chkMatchQty")
                        If PVstatus Is Nothing Then
                            regKey.SetValue(UserID & "fpv", "False")
                            PVstatus = regKey.GetValue(UserID & "fpv", "False")
                        End If

                        If SVstatus Is Nothing Then
                            regKey.SetValue(UserID & "fsv", "False")
                            SVstatus = regKey.GetValue(UserID & "fsv", "False")
                        End If

                        If BatchImeiSt Is Nothing Then
                            regKey.SetValue(UserID & "BatchIMEI", "False")
                            BatchImeiSt = regKey.GetValue(UserID & "BatchIMEI", "False")
                        End If

                        If PBZedStatus Is Nothing Then
                            regKey.SetValue(UserID & "chkZedPost", "False")
                            PBZedStatus = regKey.GetValue(UserID & "chkZedPost", "False")
                        End If

                        If MatchQtySt Is Nothing Then
                            regKey.SetValue(UserID & "chkMatchQty", "False")
                            MatchQtySt = regKey.GetValue(UserID & "chkMatchQty", "False")
                        End If

                    Catch ex As Exception
                        regKey.SetValue(UserID & "fpv", "False")
                        regKey.SetValue(UserID & "fsv", "False")
                        regKey.SetValue(UserID & "BatchIMEI", "False")
                        regKey.SetValue(UserID & "chkZedPost", "False")
                        regKey.SetValue(UserID & "chkMatchQty", "False")
                    Finally
                        regKey.Close()
                    End Try
                End If
            Catch ex As Exception

            End Try


            ' Only the four Software values below open a form. Any other value still adds the row,
            ' the node and the table.
            If Software = "Tally Solutions" Then

                Dim frmT As New FrmTally()
                frmT.Name = UserID

                ' The new form becomes an MDI child of FrmSource when it is a container, otherwise
                ' of FrmSource's own MDI parent.
                If FrmSource.IsMdiContainer Then
                    frmT.MdiParent = FrmSource
                Else
                    frmT.MdiParent = FrmSource.MdiParent
                End If


                frmT.TabControl1.TabPages.Remove(frmT.tbMessage)
                frmT.txtUserID.Text = UserID
                frmT.txtPwd.Text = Passw
                frmT.txtIpAdd.Text = UrlPort
                frmT.txtPort.Text = PortNo
                frmT.lblBooksFromDate.Text = BooksFrmDate
                frmT.lblPostFromDate.Text = PostFromDate
                frmT.Tag = "Tally"
                frmT.CmbCompany.Text = CompanyName
                frmT.Dock = System.Windows.Forms.DockStyle.Fill

                ' The Tally form forces both stop-voucher boxes on and ignores the fpv and fsv
                ' flags. The other checkboxes take registry strings, which must convert to
                ' Boolean; a value such as "yes" throws into the outer Catch after the row was
                ' added.
                frmT.ChkStopPaymentVoucher.Checked = "True"
                frmT.chkStopSalesVoucher.Checked = "True"
                frmT.ChkBatchIMEI.Checked = BatchImeiSt
                frmT.ChkMatchQtyZed.Checked = MatchQtySt

                frmT.ChkZedSalesPost.Checked = PBZedStatus

                frmT.BtnPaymentExcel.Tag = ExcelImport
                frmT.BtnReceiptExcel.Tag = ExcelImport
                frmT.BtnSalesExcel.Tag = ExcelImport
                frmT.BtnPurchaseExcel.Tag = ExcelImport
                frmT.lblCurrentMobileNo.Text = "Current Mobile No : " & CompMobileNo

                ' "N" or blank hides all four Excel buttons, and "Y" shows them. Any other value
                ' keeps the designer visibility and the Tag set above. mnuTallyImport is a single
                ' shared menu item, so the last Tally company added decides its state.
                If ExcelImport = "N" Or ExcelImport.Trim() = "" Then
                    frmT.BtnPaymentExcel.Visible = False
                    frmT.BtnReceiptExcel.Visible = False

                    frmT.BtnSalesExcel.Visible = False
                    frmT.BtnPurchaseExcel.Visible = False
                    frmT.btSaleReport.Visible = True
                    MainMDIForm.mnuTallyImport.Enabled = False
                    frmT.BtnPaymentExcel.Tag = "N"
                ElseIf ExcelImport = "Y" Then
                    frmT.BtnPaymentExcel.Visible = True
                    frmT.BtnReceiptExcel.Visible = True

                    frmT.BtnSalesExcel.Visible = True
                    frmT.BtnPurchaseExcel.Visible = True
                    frmT.btSaleReport.Visible = True
                    MainMDIForm.mnuTallyImport.Enabled = True
                    frmT.BtnPaymentExcel.Tag = "Y"
                End If

                ' The alter-invoice button is shown only when InvoiceAddEdit is "Y" and ServerUrl
                ' is non-empty. Its Tag carries ServerUrl either way under "Y".
                If InvoiceAddEdit = "Y" Then
                    frmT.btAlterInvoice.Tag = ServerUrl
                    If Not ServerUrl = "" Then
                        frmT.btAlterInvoice.Visible = True
                    End If
                End If

                Dim TallyVersion As String = ""
                If TallyVersion = "" Then
                    frmT.lblTallyVersion.Text = ""
                Else
                    frmT.lblTallyVersion.Text = "Tally Version Running : " & TallyVersion
                End If

                Dim SalesVoucherDays As Integer = 7
                Dim PaymentVoucherDays As Integer = 7
                ' A missing key makes the reads throw, and the defaults of 7 remain. A stored
                ' value that Val reads as 0, including non-numeric text, also falls back to 7.
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(_RegPath, True)
                Try

                    SalesVoucherDays = Val(regKey.GetValue(UserID & "svdays"))
                    PaymentVoucherDays = Val(regKey.GetValue(UserID & "pvdays"))
                    regKey.Close()
                Catch ex As Exception

                End Try
                If SalesVoucherDays = 0 Then
                    SalesVoucherDays = 7
                End If
                If PaymentVoucherDays = 0 Then
                    PaymentVoucherDays = 7
                End If


                frmT.txtSalesVoucherDays.Text = SalesVoucherDays
                frmT.txtPaymentVoucherDays.Text = PaymentVoucherDays
                frmT.Show()

            ElseIf Software = "Busy" Then

                ' The Busy form drops both the message and pending tabs. Its stop-voucher boxes
                ' follow the fpv and fsv registry flags.
                Dim frmT As New FrmBusy()
                frmT.Name = UserID

                If FrmSource.IsMdiContainer Then
                    frmT.MdiParent = FrmSource
                Else
                    frmT.MdiParent = FrmSource.MdiParent
                End If


                frmT.TabControl1.TabPages.Remove(frmT.tbMessage)
                frmT.TabControl1.TabPages.Remove(frmT.tbPending)


                frmT.txtUserID.Text = UserID
                frmT.txtPwd.Text = Passw
                frmT.txtIpAdd.Text = UrlPort
                frmT.txtPort.Text = PortNo
                frmT.lblBooksFromDate.Text = BooksFrmDate
                frmT.lblPostFromDate.Text = PostFromDate
                frmT.Tag = "Busy"
                frmT.CmbCompany.Text = CompanyName
                frmT.Dock = System.Windows.Forms.DockStyle.Fill

                frmT.ChkStopPaymentVoucher.Checked = PVstatus
                frmT.chkStopSalesVoucher.Checked = SVstatus

                frmT.Show()

            ElseIf Software = "ODBC" Then

                ' The ODBC and URL forms are filled identically, including the DSN name, user and
                ' password labels.
                Dim frmT As New FrmODBC()
                frmT.Name = UserID

                If FrmSource.IsMdiContainer Then
                    frmT.MdiParent = FrmSource
                Else
                    frmT.MdiParent = FrmSource.MdiParent
                End If

                frmT.txtUserID.Text = UserID
                frmT.txtPwd.Text = Passw
                frmT.txtIpAdd.Text = UrlPort
                frmT.txtPort.Text = PortNo
                frmT.lblDsnName.Text = dsn
                frmT.lblUid.Text = dsnid
                frmT.lblPwd.Text = dsnpwd
                frmT.Tag = "ODBC"
                frmT.CmbCompany.Text = CompanyName
                frmT.Dock = System.Windows.Forms.DockStyle.Fill
                frmT.Show()

            ElseIf Software = "URL" Then

                Dim frmT As New FrmURL()
                frmT.Name = UserID

                If FrmSource.IsMdiContainer Then
                    frmT.MdiParent = FrmSource
                Else
                    frmT.MdiParent = FrmSource.MdiParent
                End If

                frmT.txtUserID.Text = UserID
                frmT.txtPwd.Text = Passw
                frmT.txtIpAdd.Text = UrlPort
                frmT.txtPort.Text = PortNo
                frmT.lblDsnName.Text = dsn
                frmT.lblUid.Text = dsnid
                frmT.lblPwd.Text = dsnpwd
                frmT.Tag = "URL"
                frmT.CmbCompany.Text = CompanyName
                frmT.Dock = System.Windows.Forms.DockStyle.Fill
                frmT.Show()


            End If

            ' Expanding the root is best-effort, so a tree without a root does not abort the steps
            ' that follow.
            Try
                tv.Nodes(0).Expand()

            Catch ex As Exception

            End Try

            ' Creates a per-user table named after UserID. Any "]" is doubled to escape the
            ' bracket-quoted name, so "a]b" becomes [a]]b]. Any exception from CreateTable is
            ' ignored, and the company stays registered either way.
            Try
                Dim strSQL As String
                strSQL = "CREATE TABLE [" & Replace(UserID, "]", "]]") & "] ([msgid] NVARCHAR(1000) UNIQUE NOT NULL PRIMARY KEY,[transid] NVARCHAR(1000) NOT NULL,[rectimestamp] TIMESTAMP DEFAULT CURRENT_TIMESTAMP NOT NULL)"
                CreateTable(strSQL)
            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try

    End Sub


End Module
