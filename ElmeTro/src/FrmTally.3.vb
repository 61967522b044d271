Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports FlexCell.Grid
Imports FlexCell.Constants
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Data.SQLite
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports Newtonsoft.Json


Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

End Class
