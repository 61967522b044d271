Imports System.IO
Imports System.Data.OleDb
Imports System.ComponentModel
Imports Microsoft.Office.Interop
Imports Newtonsoft.Json
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the user confirms a file in OpenFileDialog1. It builds an OLE DB connection string
    ''' from the file's extension, looks up a table name, then reads that table into a DataTable.
    ''' </summary>
    Private Sub openFileDialog1_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        'FileNamePath
        Dim FileNamePath As String = OpenFileDialog1.FileName
        Dim Extension As String = Path.GetExtension(FileNamePath)
        ' HDR is passed as the second format argument, after the file path, into whichever
        ' connection string template is chosen.
        Dim HDR As String = "YES"
        Dim conStr As String = String.Empty
        ' Lowercasing makes ".XLS" and ".xls" take the same branch; any other extension leaves
        ' conStr empty.
        Select Case Extension.ToLowerInvariant()
            Case ".xls"
                conStr = String.Format(Excel03ConString, FileNamePath, HDR)
                Exit Select
            Case ".xlsx"

                'Connection String for Excel 2007 and above
                conStr = String.Format(Excel07ConString, FileNamePath, HDR)
                Exit Select
        End Select
        Dim TableName As String
        ' This first connection is opened only to read the schema, so the table name is known
        ' before the SELECT is built.
        Using connExcel As New OleDbConnection(conStr)
            Using cmdExcel As New OleDbCommand()
                cmdExcel.Connection = connExcel

                'Get the name of First Sheet.
                connExcel.Open()
                Dim dtExcelSchema As DataTable = connExcel.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
                ' Takes TABLE_NAME from the first row the provider returns in the schema table.
                TableName = dtExcelSchema.Rows(0)("TABLE_NAME").ToString()
                connExcel.Close()
            End Using
        End Using

        'Read Data from the first sheet
        Using conn As New OleDbConnection(conStr)
            Using cmd As New OleDbCommand()
                Using oda As New OleDbDataAdapter()
                    Dim dt As New DataTable()
                    ' Square brackets keep a table name containing spaces or other special
                    ' characters parsed as one identifier.
                    cmd.CommandText = "SELECT * From [" & TableName & "]"
                    cmd.Connection = conn
                    conn.Open()
                    oda.SelectCommand = cmd
                    ' Fill runs the SELECT and loads all returned rows and columns into dt.
                    oda.Fill(dt)
                    conn.Close()
                End Using
            End Using
        End Using
    End Sub

    Private Sub BtnPurchaseExcel_Click(sender As System.Object, e As System.EventArgs) Handles BtnPurchaseExcel.Click
        ' Delegates the purchase import entirely to PurchaseImportSub.
        PurchaseImportSub()
    End Sub

End Class
