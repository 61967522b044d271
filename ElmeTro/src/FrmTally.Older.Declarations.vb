Option Explicit On
Imports System.Data.SqlClient
Imports System.Web
Imports FlexCell
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    ''' <summary>
    ''' Declare statements are implicitly Shared, so this call needs no instance of the form. It
    ''' binds to the Win32 user32 library and can only run on Windows.
    ''' </summary>
    Private Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As IntPtr) As Long
#Region "Declarations"

#End Region


End Class
