''' <summary>
''' Form that closes itself when Button1 is clicked; its Load handler does nothing.
''' </summary>
Public Class frmHTMLReport

    Private Sub frmHTMLReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
