''' <summary>
''' Opens a browser view that, on load, navigates wbElmeTro to the address stored in its Tag;
''' pressing Escape hides the form, while Button1 closes it.
''' </summary>
Public Class frmMainForm

    Private Sub frmMainForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Hiding keeps the form instance and its loaded page, so the form can be shown again
            ' later.
            Me.Hide()
        End If
    End Sub

    Private Sub frmMainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Navigate(CStr(wbElmeTro.Tag), wbElmeTro)
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
