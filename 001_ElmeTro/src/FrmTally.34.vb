Imports System.IO
Imports System.Data.OleDb
Imports Newtonsoft.Json.Linq

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>Imports the Receipt sheet as PaymentImportSub imports the Payment sheet.</summary>
    Sub ReceiptImportSub()
        PaymentImportSub("Receipt")
    End Sub

    ''' <summary>
    ''' Creates one Tally master (ledger or stock item) for each row of the Master sheet whose Imported
    ''' value is N, then flags that row Y.
    ''' </summary>
    Sub MasterImportSub()
        Dim ImpConn As OleDbConnection = Nothing
        Dim PostCount As Integer = 0
        Try
            Dim OFdlg As New OpenFileDialog
            OFdlg.Filter = "Excel files (*.xls or .xlsx)|*.xls;*.xlsx"
            OFdlg.Title = "Choose Excel File"
            If OFdlg.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Dim ConStr As String = String.Format(If(Path.GetExtension(OFdlg.FileName) = ".xls", Excel03ConString, Excel07ConString), OFdlg.FileName, "YES", "0")
            ImpConn = New OleDbConnection(ConStr)
            ImpConn.Open()
            Dim TrnDs As New DataTable
            Dim da As New OleDbDataAdapter("Select * FROM [Master$] where UCASE([IMPORTED])='N'", ImpConn)
            da.Fill(TrnDs)
            For Each TmpRow As DataRow In TrnDs.Rows
                Dim Cell = Function(name As String) If(TrnDs.Columns.Contains(name), Trim(TmpRow.Item(name).ToString()), "")
                If ObjConMod.PostMastersImportUtility(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(Cell("PartyName")), ObjConMod.ConverToEncode(Cell("ParentName")), ObjConMod.ConverToEncode(Cell("ItemName")), Cell("Unit"), Cell("OpeningUnit"), Val(Cell("IGSTRate")), Val(Cell("CGSTRate")), Val(Cell("SGSTRate")), txtIpAdd.Text, Val(txtPort.Text), ObjConMod.ConverToEncode(Cell("Narration")), ObjConMod.ConverToEncode(Cell("Address1")), ObjConMod.ConverToEncode(Cell("Address2")), Cell("State"), Cell("PinCode"), Cell("MasterType"), Cell("TinNo"), Cell("GSTStateName"), "INDIA", Cell("HSNCode"), If(Cell("IsBatchWiseOn") = "", "No", Cell("IsBatchWiseOn")), Cell("OpeningBalance"), Cell("OpeningRate"), Cell("OpeningValue"), Cell("GSTRegistrationType")) Then
                    Dim ExcelCmd As New OleDbCommand("UPDATE [Master$] SET Imported='Y' WHERE Cstr(SrNo)=?", ImpConn)
                    ExcelCmd.Parameters.AddWithValue("@SrNo", Cell("SrNo"))
                    ExcelCmd.ExecuteNonQuery()
                    PostCount += 1
                    UpdateLabelText(CStr(PostCount) + " Masters Posted.")
                End If
            Next
            MsgBox(CStr(PostCount) + " Records Imported Successfully.")
            ImpConn.Close()
        Catch ex As Exception
            If ImpConn IsNot Nothing AndAlso ImpConn.State = ConnectionState.Open Then ImpConn.Close()
            UpdateLabelText("Error Raised : '" + ex.Message + "'")
        End Try
    End Sub

    ''' <summary>
    ''' Logs in to the Zed sales service at PnlZedSalesLogin.Tag and keeps the login in the corporate
    ''' table for this company and machine.
    ''' </summary>
    Private Sub ZedSalesLogin(UserID As String, Pwd As String, SaleFromCode As String)
        Try
            Dim PostData As String = New JObject(New JProperty("loginDetail", New JArray(New JObject(New JProperty("loginid", UserID), New JProperty("password", Pwd), New JProperty("clientKey", "YOUR_CLIENT_KEY"))))).ToString(Newtonsoft.Json.Formatting.None)
            Dim statusCode As Integer = 0
            Dim JSON As String = ObjConMod.GetZedApiAccess(PostData, "POST", PnlZedSalesLogin.Tag, AuthUserID, AuthPWD, AuthKey, statusCode)
            If JSON.Contains("FAILED") Then
                MsgBox("Please check internet.")
                Exit Sub
            End If
            If statusCode = 200 Then
                Dim o As JObject = JObject.Parse(JSON)
                AuthKey = o.SelectToken("authKey").ToString().Replace("""", "")
                ZedUserID = CStr(Val(o.SelectToken("userId").ToString().Replace("""", "")))
                ZedAccountID = CInt(Val(o.SelectToken("accountId").ToString().Replace("""", "")))
                ZedLoginID = UserID
                ZedSaleFromCode = SaleFromCode
                ZedApiUrl = PnlZedSalesLogin.Tag
                AuthPWD = Pwd
                Call ObjConMod.ExecuteNonQuery("delete from corporate where AccId='" & txtUserID.Text.Replace("'", "''") & "'")
                If ObjConMod.ExecuteNonQuery("Insert Into corporate(CompanyName,APIUrl,accid,HDDSerial,UserID,Pwd,AuthKey,AccountID,LoginID,ActiveStatus,SaleFromCode) Values('" & BtZedZenbenor.Tag & "','" & ZedApiUrl & "','" & txtUserID.Text.Replace("'", "''") & "','" & ObjConMod.GetHDSno() & "','" & ZedUserID & "','" & AuthPWD.Replace("'", "''") & "','" & AuthKey.Replace("'", "''") & "','" & ZedAccountID & "','" & ZedLoginID.Replace("'", "''") & "','Y','" & ZedSaleFromCode.Replace("'", "''") & "')") = 1 Then
                    PnlZedSalesLogin.Visible = False
                    UpdateLabelText("Congratulations! You have successfully configured with Zenbenor-ZedAxis.")
                    PicLogoZenbenor.Image = My.Resources.registeredzedsales
                    PicLogoZenbenor.Tag = "Registered"
                Else
                    UpdateLabelText("Some error occured in Zed Sales Login. Please Try Again")
                End If
            ElseIf statusCode = 401 Then
                UpdateLabelText("Invalid Zedsales Account Password. Please Try Again.")
                PnlZedSalesLogin.Visible = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>The JalroRias service takes the same login as Zed Sales.</summary>
    Private Sub JalroRiasLogin(UserID As String, Pwd As String, SaleFromCode As String)
        ZedSalesLogin(UserID, Pwd, SaleFromCode)
        JalroRiaFromCode = SaleFromCode
    End Sub
End Class
