' Pulls sales vouchers from the server named in txtServerIp ("host:port") and keeps a local copy
' of each one in the SQLite table VoucherSync, with rows tagged by a user ID taken from the form's
' Name. On load the table is created if needed and the list of sales voucher types is filled.
' btSync_Click clears local rows according to the sync mode, then LoadVoucherNumber lists the
' matching vouchers and passes each one to LoadVoucher, which fetches its details and replaces its
' stored row. Progress is shown through UpdateLabelText, which can be called from any thread.
Imports System.Data.SQLite
Imports System.Data.OleDb
Imports Newtonsoft.Json

Public Class frmTallyShrink

    ''' <summary>
    ''' Holds the form caption, which is encoded and sent as the company name with most server
    ''' requests; Load assigns it again.
    ''' </summary>
    Dim CompName As String = Me.Text
    ''' <summary>
    ''' Holds the voucher list from the last LoadVoucherNumber run; each run replaces it rather than
    ''' adding to it.
    ''' </summary>
    Dim dtVoucherNumber As New DataTable
    ''' <summary>
    ''' The table must exist before any sync check runs, so it is created before the type list is
    ''' pulled. An exception from the table step is discarded and also skips loading the type list.
    ''' </summary>
    Private Sub frmTallyShrink_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            CompName = Me.Text
            ' NEW is the starting mode, so a sync skips vouchers already stored for this user.
            cmbSyncType.Text = "NEW"
            CreateVoucherSyncTable()
            LoadVoucherType()
        Catch ex As Exception

        End Try
       
    End Sub

    Private Sub frmTallyShrink_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    ''' <summary>
    ''' The voucher number and type are packed into the thread name, separated by "þ", and the
    ''' thread starts at lowest priority.
    ''' </summary>
    Public Sub Loading_Voucher(ByVal VoucherNumer As String, ByVal VoucherType As String)
        Try
            Dim t As New System.Threading.Thread(AddressOf LoadVoucherThread)
            t.Priority = Threading.ThreadPriority.Lowest
            t.Name = VoucherNumer & "þ" & VoucherType
            t.Start()
        Catch ex As Exception

        End Try
        
    End Sub


    Private Sub LoadVoucherThread()
        Try

        Catch ex As Exception

        End Try
    End Sub

    Private Sub UpdateStatus(ByVal txt As String)
        ' The sync loop runs on the UI thread, so DoEvents lets pending messages run and the label
        ' repaint between vouchers.
        Application.DoEvents()
        lblSyncStatus.Text = txt
    End Sub
    Private Delegate Sub UpdateStatus_Delegate(ByVal txt As String)
    ''' <summary>
    ''' Off the UI thread the update is queued with BeginInvoke and does not wait; on the UI thread
    ''' it runs at once.
    ''' </summary>
    Private Sub UpdateLabelText(ByVal txt As String)
        Try
            If lblSyncStatus.InvokeRequired Then
                Dim x As New UpdateStatus_Delegate(AddressOf UpdateStatus)
                Me.lblSyncStatus.BeginInvoke(x, New Object() {txt})
            Else
                UpdateStatus(txt)
            End If
        Catch ex As Exception

        End Try
    End Sub

    'LOAD VOUCHER TYPE 
    Private Sub LoadVoucherType()
        Try
            Dim dtvType As New DataTable
            UpdateLabelText("Loading Voucher Type...")
            ' TallyMessage receives the server's response text from PullData; a False result means
            ' the request failed.
            Dim TallyMessage As String = ""
            ' The server box must read "host:port". Without a colon, index 1 throws and the load
            ' stops and shows the error.
            If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CompName), "VoucherType", txtServerIp.Text.Trim.Split(":")(0), "$Name,$NumberingMethod,$Parent", "$Parent='Sales'", dtvType, TallyMessage, "", "", txtServerIp.Text.Trim.Split(":")(1), "") Then
                UpdateLabelText("Please check Tally...")
                Exit Sub
            End If
            ' The list shows $Name. LoadVoucherNumber reads column 0 of each selected row, and
            ' that column is $Name because of the field order requested here.
            lvVoucherType.DataSource = dtvType
            lvVoucherType.DisplayMember = "$Name"
            lvVoucherType.ValueMember = "$NumberingMethod"
            UpdateLabelText("Load Complete.")
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

    End Sub

    'LOAD VOUCHER NUMBER AS PER SELECTED VOUCHER TYPE AND DATE
    Private Sub LoadVoucherNumber(Optional ByVal VoucherNumber As String = "")
        Try
            Dim dtvVoucher As New DataTable
            Dim VchType As String = ""
            ' Builds a quoted list. For example, with "Sales" and "POS" selected this gives
            ' "Sales','POS','", the Remove below trims it to "Sales','POS", and the filter wraps
            ' it as ('Sales','POS').
            For i = 0 To lvVoucherType.SelectedItems.Count - 1
                VchType &= DirectCast(lvVoucherType.SelectedItems(i), DataRowView)(0).ToString() & "','"
            Next
            ' This drops the trailing separator. With no type selected the length is zero, Remove
            ' throws and the load ends with an error message, so callers check the selection first.
            VchType = VchType.Remove(VchType.Length - 3, 3)
            Dim TallyMessage As String = ""
            UpdateLabelText("Loading Voucher Number..")
            Dim filter As String = ""
            ' With no number, the filter limits the list to the date in txtVoucherDate as eight
            ' yyyyMMdd digits, and the newest MasterID comes first.
            If VoucherNumber = "" Then
                filter = "$VoucherTypeName in ('" & VchType & "') and $Date=$$date:'" & Format(CDate(txtVoucherDate.Text), "yyyyMMdd") & "'" & IIf(VoucherNumber <> "", " and $VoucherNumber='" & VoucherNumber & "'", "") & " order by $MasterID desc"
            Else
                ' With a number, the date box is ignored, so a matching number on any date is
                ' included.
                filter = "$VoucherTypeName in ('" & VchType & "') " & IIf(VoucherNumber <> "", " and $VoucherNumber='" & VoucherNumber & "'", "") & " order by $MasterID desc"
            End If
            If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CompName), "RTSAllVouchers", txtServerIp.Text.Trim.Split(":")(0), "$VoucherNumber,$VoucherTypeName,$MasterID,$Guid,$Date", filter, dtvVoucher, TallyMessage, "", "", txtServerIp.Text.Trim.Split(":")(1), "") Then
                UpdateLabelText("Please Check Tally Server")
                Exit Sub
            End If
            dtVoucherNumber.Clear()
            dtVoucherNumber = dtvVoucher
            UpdateLabelText(dtvVoucher.Rows.Count & " Item(s) loaded.")
            ' k + 1 gives a 1-based position for the status text; with 3 rows the messages read "1
            ' of 3" through "3 of 3".
            For k = 0 To dtvVoucher.Rows.Count - 1
                ' NEW mode fetches only vouchers with no stored row for this user; any other mode
                ' fetches every listed voucher again.
                If cmbSyncType.Text = "NEW" Then
                    If ChkVoucherExist(dtvVoucher.Rows(k)("$VoucherNumber").ToString, dtvVoucher.Rows(k)("$VoucherTypeName").ToString) = False Then
                        LoadVoucher(dtvVoucher.Rows(k)("$VoucherNumber").ToString, dtvVoucher.Rows(k)("$VoucherTypeName").ToString, dtvVoucher.Rows.Count, k + 1)
                    End If
                Else
                    LoadVoucher(dtvVoucher.Rows(k)("$VoucherNumber").ToString, dtvVoucher.Rows(k)("$VoucherTypeName").ToString, dtvVoucher.Rows.Count, k + 1)
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
        
    End Sub

    Private Sub CreateVoucherSyncTable()
        ' Checking sqlite_master means the table is created only once. The reader is closed
        ' afterwards so the shared connection can run the next command.
        Dim Scmd As New SQLiteCommand("SELECT name FROM sqlite_master WHERE type='table' AND name='VoucherSync'", SqlConn)
        Dim dr As SQLiteDataReader
        dr = Scmd.ExecuteReader
        If dr.Read = False Then
            Try
                ' Each inserted row gets ReadStatus 'N' by default. An error while creating the
                ' table is ignored.
                ObjConMod.CreateTable("Create Table VoucherSync(ID INTEGER PRIMARY KEY AUTOINCREMENT,VoucherNumber nvarchar(100),VoucherType nvarchar(100),Guid nvarchar(500),MasterID numeric(18,0),vDate nvarchar(8),XML nvarchar(1000000),RectmStamp TIMESTAMP CURRENT_TIMESTAMP,ReadStatus Char(1) Default 'N',UserID nvarchar(50))")
            Catch ex As Exception

            End Try
        End If
        dr.Close()
    End Sub

    Private Sub btSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSync.Click
        ' The button is restored after the Try block, so it comes back even when the sync throws.
        btSync.Enabled = False
        btSync.Text = "Sync in Progress..."
        Try
            If lvVoucherType.SelectedItems.Count > 0 Then
                ' ALL deletes this user's rows for the chosen date, whatever their type, so every
                ' voucher of that date is fetched again.
                If cmbSyncType.Text = "ALL" Then
                    Dim Ecmd As New SQLiteCommand("delete from VoucherSync where vDate=@vDate and UserID=@UserID", SqlConn)
                    Ecmd.Parameters.AddWithValue("@vDate", Format(CDate(txtVoucherDate.Text), "yyyyMMdd"))
                    ' The UserID is the form's Name with "TallySync" removed. Every query uses
                    ' this same expression, so each form instance sees only its own rows.
                    Ecmd.Parameters.AddWithValue("@UserID", Me.Name.Replace("TallySync", ""))
                    Ecmd.ExecuteNonQuery()
                    LoadVoucherNumber("")
                ElseIf cmbSyncType.Text = "MANUAL" Then
                    ' MANUAL deletes this number's rows for every type. If the box is empty, the
                    ' message is shown and LoadVoucherNumber("") still runs, which falls back to
                    ' the date filter.
                    If txtVoucherNumber.Text.Trim <> "" Then
                        Dim Ecmd As New SQLiteCommand("delete from VoucherSync where UserID=@UserID and VoucherNumber=@VoucherNumber", SqlConn)
                        Ecmd.Parameters.AddWithValue("@UserID", Me.Name.Replace("TallySync", ""))
                        Ecmd.Parameters.AddWithValue("@VoucherNumber", txtVoucherNumber.Text)
                        Ecmd.ExecuteNonQuery()
                    Else
                        MsgBox("Please Enter Voucher Number.")
                        txtVoucherNumber.Focus()
                    End If
                    LoadVoucherNumber(txtVoucherNumber.Text.Trim)
                Else
                    ' NEW, or any other text, loads the date's vouchers without deleting anything
                    ' first.
                    LoadVoucherNumber("")
                End If
            End If
        Catch ex As Exception

        End Try
        btSync.Enabled = True
        btSync.Text = "Start Sync"
    End Sub


    'CHECK VOUCHER EXIST OR NOT
    Private Function ChkVoucherExist(ByVal VoucherNumer As String, ByVal VoucherType As String)
        ' Returns True only when a stored row matches user, number and type. Any error counts as
        ' not found, so that voucher is fetched again.
        ChkVoucherExist = False
        Try
            Dim DR As SQLiteDataReader
            Dim Scmd As New SQLiteCommand("Select * from VoucherSync where UserID=@UserID and VoucherNumber=@VoucherNumber and VoucherType=@VoucherType", SqlConn)
            Scmd.Parameters.AddWithValue("@UserID", Me.Name.Replace("TallySync", ""))
            Scmd.Parameters.AddWithValue("@VoucherNumber", VoucherNumer)
            Scmd.Parameters.AddWithValue("@VoucherType", VoucherType)
            DR = Scmd.ExecuteReader
            If DR.Read Then
                ChkVoucherExist = True
            Else
                ChkVoucherExist = False
            End If
            DR.Close()
        Catch ex As Exception
            ChkVoucherExist = False
        End Try
        Return ChkVoucherExist
    End Function


    ' LOAD VOUCHER DATA AND CREATE XML
    Private Sub LoadVoucher(ByVal VoucherNumer As String, ByVal VoucherType As String, ByVal TotalCount As Integer, ByVal CountNo As Integer)
        UpdateLabelText("Syncronizing (" & CountNo & " of " & TotalCount & ") Voucher No. " & VoucherNumer & " of " & VoucherType)
        Try

            ' Skips empty numbers and the literal text of a DataRowView, which is what a list item
            ' becomes when it is turned into a string.
            If VoucherNumer <> "" And VoucherNumer <> "System.Data.DataRowView" Then
                Dim ComData As New DataTable
                Dim TallyMessage As String = ""
                ' The collection depends on the version check: a result containing "7.2" uses
                ' CompanyVouchers, any other result uses RtsAllVouchers. The filter matches the
                ' exact trimmed number and type.
                If Not ObjConMod.PullData(ObjConMod.ConverToEncode(Me.Text), IIf(ObjConMod.CheckTallyVersion(txtServerIp.Text.Trim).Contains("7.2"), "CompanyVouchers", "RtsAllVouchers"), txtServerIp.Text.Trim.ToString.Split(":")(0), "$MasterID,$VoucherNumber,$GUID", "$VoucherNumber='" & VoucherNumer.Trim & "' and  $VoucherTypeName='" & VoucherType & "'", ComData, TallyMessage, "", "", txtServerIp.Text.Trim.ToString.Split(":")(1), "") Then
                    UpdateLabelText("Please Check Tally Server")
                    Exit Sub
                End If
                If ComData.Rows.Count > 0 Then
                    Dim SdttAllVouchers As New DataTable
                    ' Details are requested by the GUID of the first match. TallyMessage is passed
                    ' again here, and its value after this call is what gets encrypted into the
                    ' XML column.
                    If Not ObjConMod.GetSingleSalesVchAll(ObjConMod.ConverToEncode(CompName), "LEDGERNAME,DATE,AMOUNT,NARRATION,GUID,VOUCHERNUMBER,PARENT", VoucherType, txtServerIp.Text.Trim.ToString, "", SdttAllVouchers, TallyMessage, ComData.Rows(0).Item("$GUID").ToString, "") Then
                        UpdateLabelText("Invalid Voucher")
                        ' Exit Try jumps past End Try, so the final "Syncronized" message still
                        ' replaces "Invalid Voucher".
                        Exit Try
                    End If

                    ' Delete and insert run as one command, which keeps one row per user, number
                    ' and type. The affected count covers both statements, and the insert alone
                    ' adds 1, so success gives at least 1.
                    Dim Ecmd As New SQLiteCommand("delete from VoucherSync where UserID=@UserID and VoucherNumber=@VoucherNumber and VoucherType=@VoucherType ; Insert Into VoucherSync(VoucherNumber,VoucherType,Guid,MasterID,vDate,XML,UserID) Values(@VoucherNumber,@VoucherType,@Guid,@MasterID,@vDate,@XML,@UserID)", SqlConn)
                    Ecmd.Parameters.AddWithValue("@UserID", Me.Name.Replace("TallySync", ""))
                    Ecmd.Parameters.AddWithValue("@VoucherNumber", VoucherNumer)
                    Ecmd.Parameters.AddWithValue("@VoucherType", VoucherType)
                    ' Concatenating with "" turns a DBNull cell into an empty string before it is
                    ' stored.
                    Ecmd.Parameters.AddWithValue("@Guid", SdttAllVouchers.Rows(0).Item("GUID") & "")
                    Ecmd.Parameters.AddWithValue("@MasterID", SdttAllVouchers.Rows(0).Item("MASTERID") & "")
                    ' vDate comes from the voucher's DATE column; the ALL mode delete compares it
                    ' with a yyyyMMdd string.
                    Ecmd.Parameters.AddWithValue("@vDate", SdttAllVouchers.Rows(0).Item("DATE") & "")
                    ' The XML column stores the encrypted response text, not plain text.
                    Ecmd.Parameters.AddWithValue("@XML", ObjConMod.EncryptWithKey(TallyMessage, "YOUR_ENCRYPTION_KEY"))
                    If Ecmd.ExecuteNonQuery >= 1 Then
                        UpdateLabelText("Loaded (" & CountNo & " of " & TotalCount & ") Voucher No. " & VoucherNumer & " of " & VoucherType)
                    Else
                        UpdateLabelText("Load (" & CountNo & " of " & TotalCount & ") Failed of Voucher No. " & VoucherNumer & " of " & VoucherType)
                    End If
                Else
                    UpdateLabelText("Invalid Voucher Number.")
                End If
            End If
        Catch ex As Exception

            ' Exit Sub leaves this failure message on screen instead of the final success text.
            UpdateLabelText("Load (" & CountNo & " of " & TotalCount & ") Failed of Voucher No. " & VoucherNumer & " of " & VoucherType & ": " & ex.Message)
            Exit Sub
        End Try
        ' This always overwrites the per-voucher result, except when the server call failed or an error occurred.
        UpdateLabelText("Syncronized (" & CountNo & " of " & TotalCount & ") Voucher No. " & VoucherNumer & " of " & VoucherType)
    End Sub

    ''' <summary>
    ''' The voucher number box is shown and enabled only in MANUAL mode; every other mode hides and
    ''' disables it.
    ''' </summary>
    Private Sub cmbSyncType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSyncType.SelectedIndexChanged
        Try
            If cmbSyncType.Text = "MANUAL" Then
                lblEnterVoucherNumber.Visible = True
                txtVoucherNumber.Visible = True
                txtVoucherNumber.Enabled = True
            Else
                lblEnterVoucherNumber.Visible = False
                txtVoucherNumber.Visible = False
                txtVoucherNumber.Enabled = False
            End If
        Catch ex As Exception

        End Try
        
    End Sub


End Class
